using System;

namespace ProverbTeleprompter
{
    /// <summary>
    /// Finds the first key, prints its ID, stores the text given on the command line in key memory
    /// and reads it back, prints the text encrypted in software and in the key, and the answer of a
    /// licence check. The key's passwords and TEA key are taken as blank.
    /// </summary>
    static class Program
    {
        const string Blank = "FFFFFFFF";
        const string BlankTeaKey = "00000000000000000000000000000000";
        const int Address = 100;

        static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine("Usage: SoftKeyExample TEXT");
                return 2;
            }
            string text = string.Join(" ", args);
            SoftKey key = new SoftKey();

            string path = "";
            int ret = key.FindPort(0, ref path);
            if (ret != 0)
            {
                Console.Error.WriteLine("No key found ({0}).", ret);
                return 1;
            }
            int id1 = 0, id2 = 0;
            key.GetID(ref id1, ref id2, path);
            Console.WriteLine("Key ID:        {0:X8}{1:X8}", id1, id2);

            string back = "";
            ret = key.YWriteString(text, Address, Blank, Blank, path);
            if (ret == 0) ret = key.YReadString(ref back, Address, SoftKey.lstrlenA(text), Blank, Blank, path);
            if (ret != 0)
            {
                Console.Error.WriteLine("Key memory failed ({0}).", ret);
                return 1;
            }
            Console.WriteLine("Read back:     {0}", back);

            string encrypted = "";
            Console.WriteLine("StrEnc:        {0}", key.StrEnc(text, BlankTeaKey));
            ret = key.EncString(text, ref encrypted, path);
            Console.WriteLine("EncString:     {0}", ret == 0 ? encrypted : "failed (" + ret + ")");
            Console.WriteLine("Licence check: {0}", key.CheckKeyByEncstring());
            return back == text ? 0 : 1;
        }
    }
}
