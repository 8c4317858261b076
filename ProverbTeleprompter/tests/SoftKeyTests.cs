/*
 * Exercises SoftKey end to end through xUnit facts: software TEA against a fixed vector and its
 * own decoder, key discovery and identity, password-guarded byte, buffer and text memory, hardware
 * TEA, SM2 key pairs, PIN-guarded SM2 decryption and the licence checks. Every fact goes through
 * the same device, so a fact that changes passwords or the PIN restores them in a finally block.
 * The other facts, in whatever order they run, rely on Blank and Pin still being current. Failures
 * are checked by exact return codes, so the codes of different memory routines can be compared.
 */
using System;
using System.Linq;
using Xunit;

namespace ProverbTeleprompter
{
    /// <summary>
    /// Runs SoftKey against the stand-in key of stubs/, whose state lasts for the whole run, so
    /// the tests stay in this one class and put passwords and PIN back as they found them.
    /// </summary>
    public class SoftKeyTests
    {
        const string Blank = "FFFFFFFF";
        const string Pin = "123456";
        const string TeaKey = "0F1E2D3C4B5A69788796A5B4C3D2E1F0";
        /// <summary>
        /// xUnit builds a new class instance for each fact, so each fact gets a fresh SoftKey
        /// object while the device state behind it carries over.
        /// </summary>
        readonly SoftKey key = new SoftKey();

        [Fact]
        public void SoftwareTeaMatchesTheKnownVectorAndRoundTrips()
        {
            byte[] block = new byte[8], encoded = new byte[8], decoded = new byte[8];
            key.EnCode(block, encoded, new string('0', 32));
            Assert.Equal(new byte[] { 0x0A, 0x3A, 0xEA, 0x41, 0x40, 0xA9, 0xBA, 0x94 }, encoded);

            byte[] text = { 1, 2, 3, 4, 5, 6, 7, 8 };
            key.EnCode(text, encoded, TeaKey);
            key.DeCode(encoded, decoded, TeaKey);
            Assert.Equal(text, decoded);

            // "hello" is 5 bytes, shorter than one 8-byte block, yet it yields 16 hex digits, one
            // whole encrypted block that StrDec turns back into the text.
            string shortHex = key.StrEnc("hello", TeaKey);
            Assert.Equal(16, shortHex.Length);
            Assert.Equal("hello", key.StrDec(shortHex, TeaKey));
            // "abcdefghij" is 10 bytes. The first 8 are encrypted into 16 hex digits, while the
            // last two and a terminating zero stay plain as 696A00, giving 22 digits.
            string tailHex = key.StrEnc("abcdefghij", TeaKey);
            Assert.Equal(22, tailHex.Length);
            Assert.EndsWith("696A00", tailHex);
            Assert.Equal("abcdefghij", key.StrDec(tailHex, TeaKey));
        }

        [Fact]
        public void FindPortSkipsOtherHidDevicesAndCountsKeysOnly()
        {
            string path = "";
            Assert.Equal(0, key.FindPort(0, ref path));
            // Index 0 reaches the key's path even with other HID devices present. Index 1 gives
            // -92 because only one key is counted.
            Assert.Contains("vid_3689&pid_8762", path);
            Assert.Equal(-92, key.FindPort(1, ref path));
        }

        [Fact]
        public void KeyIdentifiesItselfAndAPathWithNoDeviceIsRefused()
        {
            int id1 = 0, id2 = 0;
            short version = 0, versionEx = 0;
            string chip = "";
            // An empty path is accepted by every call here. A path naming no device gives -92, the
            // same code FindPort returns past the last key.
            Assert.Equal(0, key.GetID(ref id1, ref id2, ""));
            Assert.Equal(0x1A2B3C4D, id1);
            Assert.Equal(0x5E6F7081, id2);
            Assert.Equal(0, key.NT_GetIDVersion(ref version, ""));
            Assert.Equal(0x22, version);
            Assert.Equal(0, key.NT_GetVersionEx(ref versionEx, ""));
            Assert.Equal(0x0A, versionEx);
            Assert.Equal(0, key.GetChipID(ref chip, ""));
            Assert.Equal("534B30310017429CE1073D2866A05F14", chip);
            Assert.Equal(-92, key.GetID(ref id1, ref id2, @"\\?\hid#nowhere"));
        }

        [Fact]
        public void ByteMemoryKeepsBothBanksBehindItsPasswords()
        {
            byte read = 0;
            // Addresses 7 and 300 lie in different banks. Each stores its address plus one,
            // truncated to a byte, so address 300 stores 45.
            foreach (int address in new[] { 7, 300 })
            {
                Assert.Equal(0, key.YWrite((byte)(address + 1), address, Blank, Blank, ""));
                Assert.Equal(0, key.YRead(ref read, address, Blank, Blank, ""));
                Assert.Equal((byte)(address + 1), read);
            }
            // Wrong passwords are rejected with different codes for writing (-82) and reading
            // (-83). Address 496 is past the end for both calls.
            Assert.Equal(-82, key.YWrite(1, 7, "0", "0", ""));
            Assert.Equal(-83, key.YRead(ref read, 7, "0", "0", ""));
            Assert.Equal(-81, key.YWrite(1, 496, Blank, Blank, ""));
            Assert.Equal(-81, key.YRead(ref read, 496, Blank, Blank, ""));
        }

        [Fact]
        public void BufferMemoryRoundTripsAcrossChunksFromAnUnalignedAddress()
        {
            // The data is 300 bytes of i*7, truncated to a byte and written from address 5, so the
            // transfer starts off a chunk boundary and spans several chunks.
            byte[] data = Enumerable.Range(0, 300).Select(i => (byte)(i * 7)).ToArray();
            byte[] back = new byte[300];
            Assert.Equal(0, key.YWriteEx(data, 5, data.Length, Blank, Blank, ""));
            Assert.Equal(0, key.YReadEx(back, 5, 300, Blank, Blank, ""));
            Assert.Equal(data, back);
            // Seven bytes from 490 reach 496, the address the byte test showed is refused, so the
            // whole transfer fails with -81.
            Assert.Equal(-81, key.YWriteEx(data, 490, 7, Blank, Blank, ""));
            Assert.Equal(-81, key.YReadEx(back, 490, 7, Blank, Blank, ""));
        }

        [Fact]
        public void TextMemoryRoundTripsAndStopsAtTheDataEnd()
        {
            string text = "Proverbs 4:7";
            string back = "";
            Assert.Equal(0, key.YWriteString(text, 240, Blank, Blank, ""));
            Assert.Equal(0, key.YReadString(ref back, 240, text.Length, Blank, Blank, ""));
            Assert.Equal(text, back);
            // Twelve characters from 490 would end at 501. The text routines report this with -47,
            // not the -81 of the byte and buffer routines.
            Assert.Equal(-47, key.YWriteString(text, 490, Blank, Blank, ""));
            Assert.Equal(-47, key.YReadString(ref back, 490, text.Length, Blank, Blank, ""));
        }

        [Fact]
        public void NewPasswordsReplaceTheBlankOnes()
        {
            byte read = 0;
            try
            {
                // From here the blank read password no longer opens memory but the new pair does,
                // and the same holds for the write password set next.
                Assert.Equal(0, key.SetReadPassword(Blank, Blank, "12345678", "9ABCDEF0", ""));
                Assert.Equal(-83, key.YRead(ref read, 0, Blank, Blank, ""));
                Assert.Equal(0, key.YRead(ref read, 0, "12345678", "9ABCDEF0", ""));

                Assert.Equal(0, key.SetWritePassword(Blank, Blank, "1111", "2222", ""));
                Assert.Equal(-82, key.YWrite(3, 0, Blank, Blank, ""));
                Assert.Equal(0, key.YWrite(3, 0, "1111", "2222", ""));
            }
            finally
            {
                key.SetReadPassword("1111", "2222", Blank, Blank, "");
                key.SetWritePassword("1111", "2222", Blank, Blank, "");
            }
            // The byte at address 0 still holds the 3 written under the changed password, and
            // writing 0 resets it for later runs.
            Assert.Equal(0, key.YRead(ref read, 0, Blank, Blank, ""));
            Assert.Equal(3, read);
            Assert.Equal(0, key.YWrite(0, 0, Blank, Blank, ""));
        }

        [Fact]
        public void HardwareTeaAgreesWithSoftwareTea()
        {
            byte[] block = { 9, 8, 7, 6, 5, 4, 3, 2 }, fromKey = new byte[8], fromSoftware = new byte[8];
            string hex = "";
            // SetCal_2 loads TeaKey into the device, so Cal's one-block result can be compared
            // with EnCode under the same key.
            Assert.Equal(0, key.SetCal_2(TeaKey, ""));
            Assert.Equal(0, key.Cal(block, fromKey, ""));
            key.EnCode(block, fromSoftware, TeaKey);
            Assert.Equal(fromSoftware, fromKey);
            // Seventeen characters make two full blocks and a one-character tail, so hardware and
            // software must agree on both blocks and on the tail.
            Assert.Equal(0, key.EncString("abcdefghijklmnopq", ref hex, ""));
            Assert.Equal(key.StrEnc("abcdefghijklmnopq", TeaKey), hex);
        }

        [Fact]
        public void ResetAndModeCommandsSucceed()
        {
            Assert.Equal(0, key.ReSet(""));
            Assert.Equal(0, key.SetHidOnly(true, ""));
            Assert.Equal(0, key.SetHidOnly(false, ""));
            Assert.Equal(0, key.SetUReadOnly(""));
        }

        [Fact]
        public void Sm2KeyPairIsGeneratedStoredAndReadBack()
        {
            string pri = "", x = "", y = "", name = "";
            // Each part is 64 hex digits, that is 32 bytes. The pair is then stored under a name,
            // and the public half and the name are read back unchanged.
            Assert.Equal(0, key.YT_GenKeyPair(ref pri, ref x, ref y, ""));
            Assert.All(new[] { pri, x, y }, k => Assert.Equal(64, k.Length));
            Assert.Equal(0, key.Set_SM2_KeyPair(pri, x, y, "teleprompter", ""));
            string gotX = "", gotY = "";
            Assert.Equal(0, key.Get_SM2_PubKey(ref gotX, ref gotY, ref name, ""));
            Assert.Equal(x, gotX);
            Assert.Equal(y, gotY);
            Assert.Equal("teleprompter", name);
        }

        [Fact]
        public void Sm2DataRoundTripsOverTwoPacketsAndNeedsThePin()
        {
            byte[] plain = Enumerable.Range(0, 200).Select(i => (byte)(255 - i)).ToArray();
            // The 200 bytes travel as two packets, each adding SM2_ADDBYTE bytes, so the cipher
            // buffer holds 200 + 2 * SM2_ADDBYTE. Decryption takes the PIN, and a wrong one gives
            // FAILPINPWD.
            byte[] cipher = new byte[200 + 2 * SoftKey.SM2_ADDBYTE], back = new byte[200];
            Assert.Equal(0, key.SM2_EncBuf(plain, cipher, plain.Length, ""));
            Assert.Equal(0, key.SM2_DecBuf(cipher, back, cipher.Length, Pin, ""));
            Assert.Equal(plain, back);
            Assert.Equal(SoftKey.FAILPINPWD, key.SM2_DecBuf(cipher, back, cipher.Length, "000000", ""));

            string text = "In the beginning was the Word", hex = "", decoded = "";
            Assert.Equal(0, key.SM2_EncString(text, ref hex, ""));
            Assert.Equal(0, key.SM2_DecString(hex, ref decoded, Pin, ""));
            Assert.Equal(text, decoded);
            Assert.Equal(SoftKey.FAILPINPWD, key.SM2_DecString(hex, ref decoded, "654321", ""));

            // A string of MAX_ENCLEN - 1 characters encrypts to exactly MAX_DECLEN bytes, shown as
            // twice as many hex digits, and still decrypts whole.
            string full = new string('x', SoftKey.MAX_ENCLEN - 1);
            Assert.Equal(0, key.SM2_EncString(full, ref hex, ""));
            Assert.Equal(2 * SoftKey.MAX_DECLEN, hex.Length);
            Assert.Equal(0, key.SM2_DecString(hex, ref decoded, Pin, ""));
            Assert.Equal(full, decoded);
        }

        [Fact]
        public void PinChangesOnlyWithTheRightOldPin()
        {
            string hex = "", decoded = "";
            // The text is encrypted before any PIN change, so decrypting it under PIN "7" shows
            // that changing the PIN leaves the SM2 key pair as it was.
            Assert.Equal(0, key.SM2_EncString("Wisdom", ref hex, ""));
            try
            {
                Assert.Equal(0, key.YtSetPin(Pin, "246810", ""));
                // After the first change the old Pin no longer authorises a change. The next step
                // shows that a one-digit PIN is accepted.
                Assert.Equal(SoftKey.FAILPINPWD, key.YtSetPin(Pin, "999999", ""));
                Assert.Equal(0, key.YtSetPin("246810", "7", ""));
                Assert.Equal(0, key.SM2_DecString(hex, ref decoded, "7", ""));
                Assert.Equal("Wisdom", decoded);
            }
            finally
            {
                // The PIN may be 246810 or 7, depending on where a failure stopped, so both are
                // tried and the one that doesn't match just fails. Setting Pin to itself
                // afterwards confirms it is current.
                key.YtSetPin("246810", Pin, "");
                key.YtSetPin("7", Pin, "");
            }
            Assert.Equal(0, key.YtSetPin(Pin, Pin, ""));
        }

        [Fact]
        public void LicenceChecksRefuseTheBlankKey()
        {
            // Both licence checks give -92 against this key.
            Assert.Equal(-92, key.CheckKeyByReadEprom());
            Assert.Equal(-92, key.CheckKeyByEncstring());
        }
    }
}
