/*
 * Provides the symmetric encryption behind the client-side encryption algorithms 0-12, plus hex
 * and base64 coding. EncryptionContext is the entry point. It takes an algorithm number and a key
 * and IV, given directly or derived from a password by KeyDerivation, and streams the input
 * through a CryptoStream using the transform from CipherSuite.Create. CipherSuite chooses, per
 * number, between platform SymmetricAlgorithm transforms and BouncyCastle engines wrapped in
 * BufferedTransform. BlockChainTransform adds chaining and padding over a per-block primitive, and
 * BlockCipherCore runs AES blocks with a cached platform ECB transform keyed by the subkey array.
 * The CipherTransform subclasses each tie one algorithm number to a decrypting transform.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Engines;
using Org.BouncyCastle.Crypto.Modes;
using Org.BouncyCastle.Crypto.Paddings;
using Org.BouncyCastle.Crypto.Parameters;

namespace App.Uploads
{
    /// <summary>Symmetric algorithm base that lets subclasses set the key and IV values.</summary>
    internal abstract class SymmetricCipherBase : SymmetricAlgorithm
    {
        /// <summary>Sets the key.</summary>
        protected void SetKey(byte[] key) { KeyValue = (byte[])key.Clone(); KeySizeValue = key.Length * 8; }

        /// <summary>Sets the IV.</summary>
        protected void SetIV(byte[] iv) { IVValue = (byte[])iv.Clone(); }
    }

    /// <summary>
    /// 128-bit block cipher primitive (AES). The key schedule keeps the key in the subkey arrays;
    /// blocks run through the platform AES in ECB mode.
    /// </summary>
    internal static class BlockCipherCore
    {
        /// <summary>
        /// Holds one cached platform transform per subkey array. The weak table drops an entry once
        /// its array is collected, so each array from ExpandKey has its transform built once.
        /// </summary>
        private static readonly ConditionalWeakTable<uint[], ICryptoTransform> Encryptors = new ConditionalWeakTable<uint[], ICryptoTransform>();
        private static readonly ConditionalWeakTable<uint[], ICryptoTransform> Decryptors = new ConditionalWeakTable<uint[], ICryptoTransform>();

        /// <summary>Key schedule: fills both subkey arrays from the key; returns the round count (10, 12, 14).</summary>
        public static int ExpandKey(byte[] key, int offset, int length, uint[] encSubkeys, uint[] decSubkeys)
        {
            // Only the three AES key lengths are accepted; any other length throws before a subkey
            // is written.
            if (length != 16 && length != 24 && length != 32) throw new CryptographicException("Invalid AES key length.");
            // Each 4-byte group of the key becomes one word, read in the machine's byte order.
            // Both arrays receive the same raw key words.
            for (int i = 0; i < length / 4; i++)
            {
                uint word = BitConverter.ToUInt32(key, offset + 4 * i);
                encSubkeys[i] = word;
                decSubkeys[i] = word;
            }
            // The round count follows the key length: 16 bytes give 6 + 4 = 10, 24 give 12 and 32
            // give 14. Run relies on this to recover the key length.
            return 6 + length / 4;
        }

        /// <summary>Encrypts one block in place.</summary>
        public static void EncryptBlock(byte[] block, uint[] subkeys, int rounds) { Run(Encryptors, block, subkeys, rounds, true); }

        /// <summary>Decrypts one block in place.</summary>
        public static void DecryptBlock(byte[] block, uint[] subkeys, int rounds) { Run(Decryptors, block, subkeys, rounds, false); }

        private static void Run(ConditionalWeakTable<uint[], ICryptoTransform> cache, byte[] block, uint[] subkeys, int rounds, bool encrypt)
        {
            // GetValue builds a transform only on the first call for a given array and reuses it
            // afterwards. The encrypt flag of that first call fixes the direction, which is why
            // encryptors and decryptors use separate tables.
            ICryptoTransform t = cache.GetValue(subkeys, s =>
            {
                // The key length is recovered from the round count: 10 rounds give (10 - 6) * 4 =
                // 16 bytes, that is, the first four subkey words.
                byte[] key = new byte[(rounds - 6) * 4];
                // Words are turned back into bytes in the same byte order ExpandKey read them, so
                // the rebuilt key equals the original key bytes.
                for (int i = 0; i < key.Length / 4; i++) Array.Copy(BitConverter.GetBytes(s[i]), 0, key, 4 * i, 4);
                using (Aes aes = Aes.Create())
                {
                    // ECB without padding makes each TransformBlock call one independent AES
                    // block; the IV argument has no effect in ECB.
                    aes.Mode = CipherMode.ECB;
                    aes.Padding = PaddingMode.None;
                    return encrypt ? aes.CreateEncryptor(key, new byte[16]) : aes.CreateDecryptor(key, new byte[16]);
                }
            });
            // Exactly 16 bytes are transformed, in place, so the caller's block must hold at least
            // 16 bytes.
            t.TransformBlock(block, 0, 16, block, 0);
        }
    }

    /// <summary>
    /// Block chaining over a block primitive that works on <see cref="block"/> in place: CBC, ECB,
    /// CFB and OFB with PKCS7 or no padding.
    /// </summary>
    internal abstract class BlockChainTransform : ICryptoTransform
    {
        /// <summary>
        /// This mode value takes the same feedback path as CFB in Process.
        /// </summary>
        private const CipherMode InterleavedCfb = (CipherMode)6;

        /// <summary>Current block.</summary>
        protected internal byte[] block;

        /// <summary>Chaining mode.</summary>
        protected internal CipherMode chainingMode;

        /// <summary>Set once the subclass has its key schedule.</summary>
        protected internal bool ar, at;

        /// <summary>
        /// The block length in bytes; block, chain and each processed slice of input and output all
        /// have this length.
        /// </summary>
        private readonly int size;
        private readonly PaddingMode padding;
        private readonly bool encrypting;
        /// <summary>
        /// The feedback value: it starts as the IV and is updated after every processed block.
        /// </summary>
        private readonly byte[] chain;
        /// <summary>
        /// The last decrypted block while padding is on, kept back because only the final call can
        /// tell whether it carries padding.
        /// </summary>
        private byte[] held;

        protected BlockChainTransform(byte[] iv, int blockBytes, int outputBytes, CipherMode mode, PaddingMode padding, int feedbackSize, bool encrypting)
        {
            size = blockBytes;
            chainingMode = mode;
            this.padding = padding;
            this.encrypting = encrypting;
            block = new byte[size];
            chain = new byte[size];
            // An IV longer than a block is cut to the block size; a shorter IV fills only its own
            // length of the chain.
            if (iv != null) Array.Copy(iv, chain, Math.Min(iv.Length, size));
        }

        /// <summary>Runs the primitive on <see cref="block"/>.</summary>
        protected abstract void RunBlock();

        public int InputBlockSize { get { return size; } }
        public int OutputBlockSize { get { return size; } }
        public bool CanTransformMultipleBlocks { get { return true; } }
        /// <summary>
        /// Not reusable, because chain and held carry over from one call to the next.
        /// </summary>
        public bool CanReuseTransform { get { return false; } }

        public int TransformBlock(byte[] input, int offset, int count, byte[] output, int outputOffset)
        {
            int written = 0;
            // Input is consumed in whole blocks, each reading size bytes, so callers pass a count
            // that is a multiple of size.
            for (int i = 0; i < count; i += size)
            {
                if (!encrypting && padding != PaddingMode.None)
                {
                    // The last block is held back until the final call strips the padding.
                    if (held != null) { Array.Copy(held, 0, output, outputOffset + written, size); written += size; }
                    held = new byte[size];
                    Process(input, offset + i, held, 0);
                }
                else
                {
                    Process(input, offset + i, output, outputOffset + written);
                    written += size;
                }
            }
            // This can be one block less than count when decrypting with padding.
            return written;
        }

        public byte[] TransformFinalBlock(byte[] input, int offset, int count)
        {
            MemoryStream result = new MemoryStream();
            if (encrypting)
            {
                // Only whole blocks are processed here: with count 20 and size 16, full is 16 and
                // rest is 4.
                int full = count - count % size;
                byte[] buffer = new byte[size];
                for (int i = 0; i < full; i += size) { Process(input, offset + i, buffer, 0); result.Write(buffer, 0, size); }
                int rest = count - full;
                if (padding == PaddingMode.PKCS7)
                {
                    byte[] last = new byte[size];
                    Array.Copy(input, offset + full, last, 0, rest);
                    // Each PKCS7 pad byte equals the pad length; with rest 4 and size 16, twelve
                    // bytes of value 12 are added. When rest is 0, a whole extra block of sixteen
                    // bytes of value 16 is written, so the output always grows.
                    for (int i = rest; i < size; i++) last[i] = (byte)(size - rest);
                    Process(last, 0, buffer, 0);
                    result.Write(buffer, 0, size);
                }
                else if (rest != 0) throw new CryptographicException("Input is not a whole number of blocks.");
                return result.ToArray();
            }
            // Decryption input must be whole blocks, whatever the padding.
            if (count % size != 0) throw new CryptographicException("Input is not a whole number of blocks.");
            byte[] plain = new byte[count];
            TransformBlock(input, offset, count, plain, 0);
            // With padding, one block's worth is left out here because held still carries the
            // final block to be unpadded.
            result.Write(plain, 0, padding == PaddingMode.None ? count : Math.Max(0, count - size));
            if (padding != PaddingMode.None)
            {
                // Nothing held means no block was ever decrypted, so there is no padding to strip.
                if (held == null) return result.ToArray();
                // The last byte gives the pad length. It must be between 1 and size, and every pad
                // byte must equal it; a block ending in four bytes of value 4 yields 16 - 4 = 12
                // data bytes.
                int pad = held[size - 1];
                if (pad < 1 || pad > size) throw new CryptographicException("Padding is invalid.");
                for (int i = size - pad; i < size; i++) if (held[i] != pad) throw new CryptographicException("Padding is invalid.");
                result.Write(held, 0, size - pad);
                // held is cleared so no block is carried into a later call.
                held = null;
            }
            return result.ToArray();
        }

        private void Process(byte[] input, int offset, byte[] output, int outputOffset)
        {
            // In ECB each block is run through the primitive on its own, with no chaining.
            if (chainingMode == CipherMode.ECB)
            {
                Array.Copy(input, offset, block, 0, size);
                RunBlock();
                Array.Copy(block, 0, output, outputOffset, size);
            }
            else if (chainingMode == CipherMode.CFB || chainingMode == CipherMode.OFB || chainingMode == InterleavedCfb)
            {
                // Feedback modes run the primitive on the chain value, not on the data, and XOR
                // the result onto the input. Encryption and decryption therefore go through the
                // same XOR path.
                Array.Copy(chain, block, size);
                RunBlock();
                for (int i = 0; i < size; i++) output[outputOffset + i] = (byte)(input[offset + i] ^ block[i]);
                // OFB feeds back the primitive's output. CFB feeds back the ciphertext, which is
                // the output when encrypting and the input when decrypting.
                if (chainingMode == CipherMode.OFB) Array.Copy(block, chain, size);
                else Array.Copy(encrypting ? output : input, encrypting ? outputOffset : offset, chain, 0, size);
            }
            else if (encrypting)
            {
                // Any other mode is treated as CBC: the plaintext is XORed with the chain before
                // the primitive runs, and the ciphertext becomes the next chain.
                for (int i = 0; i < size; i++) block[i] = (byte)(input[offset + i] ^ chain[i]);
                RunBlock();
                Array.Copy(block, chain, size);
                Array.Copy(block, 0, output, outputOffset, size);
            }
            else
            {
                // CBC decryption runs the primitive first and then XORs with the previous
                // ciphertext; the input block is saved as the next chain.
                Array.Copy(input, offset, block, 0, size);
                RunBlock();
                for (int i = 0; i < size; i++) output[outputOffset + i] = (byte)(block[i] ^ chain[i]);
                Array.Copy(input, offset, chain, 0, size);
            }
        }

        public void Dispose() { }
    }

    /// <summary>Encrypting chain transform; subclasses encrypt <see cref="BlockChainTransform.block"/>.</summary>
    internal abstract class BlockTransformBase : BlockChainTransform
    {
        protected BlockTransformBase(byte[] iv, int blockBytes, int outputBytes, CipherMode mode, PaddingMode padding, int feedbackSize)
            : base(iv, blockBytes, outputBytes, mode, padding, feedbackSize, true) { }

        /// <summary>Encrypts the current block in place.</summary>
        protected abstract void EncryptBlock();

        /// <summary>
        /// Every block is handed to the subclass's encrypt step.
        /// </summary>
        protected override void RunBlock() { EncryptBlock(); }
    }

    /// <summary>Decrypting chain transform; subclasses transform <see cref="BlockChainTransform.block"/>.</summary>
    internal abstract class ModalBlockBase : BlockChainTransform
    {
        protected ModalBlockBase(byte[] iv, int blockBytes, int outputBytes, CipherMode mode, PaddingMode padding, int feedbackSize)
            : base(iv, blockBytes, outputBytes, mode, padding, feedbackSize, false) { }

        /// <summary>Transforms the current block in place.</summary>
        protected abstract void TransformBlock();

        /// <summary>
        /// Every block is handed to the subclass's own transform step.
        /// </summary>
        protected override void RunBlock() { TransformBlock(); }
    }

    /// <summary>AES block-by-block transform without chaining or padding.</summary>
    internal class EcbTransform : CipherTransform
    {
        /// <summary>
        /// Runs AES through the platform, one block at a time; the key length decides between 128,
        /// 192 and 256-bit AES.
        /// </summary>
        public EcbTransform(byte[] key, bool encrypt) : base(CipherSuite.Platform(Aes.Create(), key, new byte[16], CipherMode.ECB, PaddingMode.None, encrypt)) { }
    }

    /// <summary>ICryptoTransform that forwards to another transform.</summary>
    internal class CipherTransform : ICryptoTransform
    {
        private readonly ICryptoTransform inner;

        /// <summary>
        /// Every member forwards to inner, including Dispose, so disposing this wrapper disposes
        /// the wrapped transform.
        /// </summary>
        public CipherTransform(ICryptoTransform inner) { this.inner = inner; }

        public int InputBlockSize { get { return inner.InputBlockSize; } }
        public int OutputBlockSize { get { return inner.OutputBlockSize; } }
        public bool CanTransformMultipleBlocks { get { return inner.CanTransformMultipleBlocks; } }
        public bool CanReuseTransform { get { return inner.CanReuseTransform; } }
        public int TransformBlock(byte[] input, int offset, int count, byte[] output, int outputOffset) { return inner.TransformBlock(input, offset, count, output, outputOffset); }
        public byte[] TransformFinalBlock(byte[] input, int offset, int count) { return inner.TransformFinalBlock(input, offset, count); }
        public void Dispose() { inner.Dispose(); }
    }

    /// <summary>Triple DES with a 24-byte key (decrypting).</summary>
    internal class TripleDesCipher192 : CipherTransform
    {
        /// <summary>
        /// Always builds a decryptor for suite number 1; the key, IV, mode and padding pass through
        /// unchanged.
        /// </summary>
        public TripleDesCipher192(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(1, key, iv, mode, padding, false)) { }
    }

    /// <summary>Triple DES with a 16-byte key (decrypting).</summary>
    internal class TripleDesCipher128 : CipherTransform
    {
        /// <summary>
        /// Suite number 2 shares the platform TripleDES path with number 1, so the length of the
        /// key passed decides the key variant.
        /// </summary>
        public TripleDesCipher128(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(2, key, iv, mode, padding, false)) { }
    }

    /// <summary>DES (decrypting).</summary>
    internal class DesCipher : CipherTransform
    {
        /// <summary>
        /// Suite number 3 uses the platform DES with the given mode and padding.
        /// </summary>
        public DesCipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(3, key, iv, mode, padding, false)) { }
    }

    /// <summary>RC2 (decrypting).</summary>
    internal class Rc2Cipher : CipherTransform
    {
        /// <summary>
        /// Suite number 4 uses the platform RC2 with the given mode and padding.
        /// </summary>
        public Rc2Cipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(4, key, iv, mode, padding, false)) { }
    }

    /// <summary>Rijndael with a 192-bit key (decrypting).</summary>
    internal class RijndaelCipher192 : CipherTransform
    {
        /// <summary>
        /// Suite number 5 uses the platform Aes, as number 9 does; only the key length given
        /// separates them.
        /// </summary>
        public RijndaelCipher192(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(5, key, iv, mode, padding, false)) { }
    }

    /// <summary>Rijndael with 256-bit blocks and key (decrypting).</summary>
    internal class RijndaelCipher256Legacy : CipherTransform
    {
        /// <summary>
        /// Suite number 6 uses RijndaelManaged with a 256-bit block, so the IV must be 32 bytes.
        /// </summary>
        public RijndaelCipher256Legacy(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding) : base(CipherSuite.Create(6, key, iv, mode, padding, false)) { }
    }

    /// <summary>Camellia with a 128-bit key (decrypting).</summary>
    internal class Camellia128Cipher : CipherTransform
    {
        /// <summary>
        /// Camellia goes through CipherSuite.Block, which always uses CBC with PKCS7 whatever mode
        /// and padding are given.
        /// </summary>
        public Camellia128Cipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(7, key, iv, mode, padding, false)) { }
    }

    /// <summary>Camellia with a 256-bit key (decrypting).</summary>
    internal class Camellia256Cipher : CipherTransform
    {
        public Camellia256Cipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(8, key, iv, mode, padding, false)) { }
    }

    /// <summary>AES with a 256-bit key (decrypting).</summary>
    internal class Aes256Cipher : CipherTransform
    {
        public Aes256Cipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int feedback) : base(CipherSuite.Create(9, key, iv, mode, padding, false)) { }
    }

    /// <summary>SEED (decrypting).</summary>
    internal class SeedCipher : CipherTransform
    {
        /// <summary>
        /// SEED also goes through CipherSuite.Block, always CBC with PKCS7.
        /// </summary>
        public SeedCipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int blockBytes, int feedback) : base(CipherSuite.Create(10, key, iv, mode, padding, false)) { }
    }

    /// <summary>ChaCha20 stream cipher.</summary>
    internal class ChaCha20Cipher : CipherTransform
    {
        /// <summary>
        /// Suite number 11 uses ChaCha7539Engine; IvBytes gives it a 12-byte IV.
        /// </summary>
        public ChaCha20Cipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int counter) : base(CipherSuite.Create(11, key, iv, mode, padding, false)) { }
    }

    /// <summary>Salsa20 stream cipher (20 rounds).</summary>
    internal class Salsa20Cipher : CipherTransform
    {
        /// <summary>
        /// Suite number 12 uses Salsa20Engine with 20 rounds; IvBytes gives it an 8-byte IV.
        /// </summary>
        public Salsa20Cipher(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, int counter, int rounds, int variant) : base(CipherSuite.Create(12, key, iv, mode, padding, false)) { }
    }

    /// <summary>
    /// The client-side encryption algorithms 0-12: names, key and IV sizes, and transforms.
    /// </summary>
    internal static class CipherSuite
    {
        /// <summary>
        /// Three parallel tables indexed by algorithm number, where entry i of each describes the
        /// same algorithm. For example, index 1 is "3DES" with a 192-bit key and an 8-byte IV.
        /// </summary>
        private static readonly string[] Names = { "AES", "3DES", "3DES128", "DES", "RC2", "Rijndael192", "Rijndael256", "Camellia128", "Camellia256", "AES256", "SEED", "ChaCha20", "Salsa20" };
        private static readonly int[] KeyBits = { 256, 192, 128, 64, 128, 192, 256, 128, 256, 256, 128, 256, 256 };
        private static readonly int[] IvBytes = { 16, 8, 8, 8, 8, 16, 32, 16, 16, 16, 16, 12, 8 };

        /// <summary>Name of an algorithm.</summary>
        public static string Name(int algorithm) { return Names[algorithm]; }

        /// <summary>Key size in bits.</summary>
        public static int KeySize(int algorithm) { return KeyBits[algorithm]; }

        /// <summary>IV size in bytes of a named algorithm.</summary>
        public static int IvSize(string name) { return IvBytes[Math.Max(0, Array.IndexOf(Names, name))]; }

        /// <summary>Creates the encrypting or decrypting transform of an algorithm.</summary>
        public static ICryptoTransform Create(int algorithm, byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, bool encrypt)
        {
            try
            {
                switch (algorithm)
                {
                    // Algorithm 0 goes through the Encryptor and Decryptor classes rather than the
                    // platform path.
                    case 0: return encrypt ? (ICryptoTransform)new Encryptor(key, iv, mode, padding, 128) : new Decryptor(key, iv, mode, padding, 128);
                    // Both TripleDES numbers take the same path; the key array's length sets the
                    // variant.
                    case 1: case 2: return Platform(TripleDES.Create(), key, iv, mode, padding, encrypt);
                    case 3: return Platform(DES.Create(), key, iv, mode, padding, encrypt);
                    case 4: return Platform(RC2.Create(), key, iv, mode, padding, encrypt);
                    case 5: case 9: return Platform(Aes.Create(), key, iv, mode, padding, encrypt);
                    case 6:
                        RijndaelManaged rijndael = new RijndaelManaged { BlockSize = 256 };
                        return Platform(rijndael, key, iv, mode, padding, encrypt);
                    // Block engines ignore the mode and padding arguments.
                    case 7: case 8: return Block(new CamelliaEngine(), key, iv, encrypt);
                    case 10: return Block(new SeedEngine(), key, iv, encrypt);
                    // The stream ciphers have no block structure, so mode and padding have no
                    // effect on them.
                    case 11: return Stream(new ChaCha7539Engine(), key, iv, encrypt);
                    case 12: return Stream(new Salsa20Engine(20), key, iv, encrypt);
                    // A number outside 0-12 throws ProviderException, which the catch below does
                    // not handle, so it reaches the caller unchanged.
                    default: throw new ProviderException(2801, "Invalid encryption algorithm.");
                }
            }
            catch (ArgumentException e)
            {
                // An ArgumentException raised while building a transform becomes a
                // CryptographicException, so EncryptionContext reports it like other cipher
                // failures.
                throw new CryptographicException(e.Message, e);
            }
        }

        internal static ICryptoTransform Platform(SymmetricAlgorithm algorithm, byte[] key, byte[] iv, CipherMode mode, PaddingMode padding, bool encrypt)
        {
            // Mode and padding are set before the transform is created; the algorithm object is
            // disposed once the transform has been returned.
            using (algorithm)
            {
                algorithm.Mode = mode;
                algorithm.Padding = padding;
                return encrypt ? algorithm.CreateEncryptor(key, iv) : algorithm.CreateDecryptor(key, iv);
            }
        }

        private static ICryptoTransform Block(IBlockCipher engine, byte[] key, byte[] iv, bool encrypt)
        {
            // Block engines always run in CBC with PKCS7 padding.
            PaddedBufferedBlockCipher cipher = new PaddedBufferedBlockCipher(new CbcBlockCipher(engine), new Pkcs7Padding());
            cipher.Init(encrypt, new ParametersWithIV(new KeyParameter(key), iv));
            // The reported block size comes from the engine, which is 16 bytes for Camellia and
            // SEED.
            return new BufferedTransform(cipher, engine.GetBlockSize());
        }

        private static ICryptoTransform Stream(IStreamCipher engine, byte[] key, byte[] iv, bool encrypt)
        {
            BufferedStreamCipher cipher = new BufferedStreamCipher(engine);
            cipher.Init(encrypt, new ParametersWithIV(new KeyParameter(key), iv));
            // Stream ciphers report a one-byte block size.
            return new BufferedTransform(cipher, 1);
        }

        /// <summary>ICryptoTransform over a BouncyCastle buffered cipher.</summary>
        private sealed class BufferedTransform : ICryptoTransform
        {
            private readonly IBufferedCipher cipher;
            private readonly int size;

            public BufferedTransform(IBufferedCipher cipher, int size) { this.cipher = cipher; this.size = size; }

            public int InputBlockSize { get { return size; } }
            public int OutputBlockSize { get { return size; } }
            public bool CanTransformMultipleBlocks { get { return true; } }
            public bool CanReuseTransform { get { return false; } }

            public int TransformBlock(byte[] input, int offset, int count, byte[] output, int outputOffset)
            {
                // The buffered cipher may return fewer bytes than it took, holding back a partial
                // or final block for DoFinal. A null result counts as zero bytes written.
                byte[] result = cipher.ProcessBytes(input, offset, count) ?? new byte[0];
                Array.Copy(result, 0, output, outputOffset, result.Length);
                return result.Length;
            }

            public byte[] TransformFinalBlock(byte[] input, int offset, int count)
            {
                // DoFinal releases the held bytes and adds or checks the padding; a padding
                // failure surfaces as CryptographicException, which EncryptionContext catches.
                try { return cipher.DoFinal(input, offset, count); }
                catch (InvalidCipherTextException e) { throw new CryptographicException(e.Message, e); }
            }

            public void Dispose() { }
        }
    }

    /// <summary>Derives key and IV bytes from a password (EVP_BytesToKey with SHA-256).</summary>
    internal class KeyDerivation
    {
        /// <summary>
        /// Starts empty, so deriving before SetPassword hashes an empty password.
        /// </summary>
        private byte[] password = new byte[0];

        /// <summary>Sets the password.</summary>
        public void SetPassword(string value) { password = Encoding.UTF8.GetBytes(value ?? ""); }

        /// <summary>Fills key and iv; each round hashes the previous digest and the password iterations times.</summary>
        public void Derive(int iterations, byte[] key, byte[] iv, bool unused)
        {
            // The total length needed is the key plus the IV; AES with 32 + 16 = 48 bytes takes
            // two digest rounds.
            byte[] output = new byte[key.Length + iv.Length];
            // The first round has no previous digest, so it hashes the password alone.
            byte[] previous = new byte[0];
            using (SHA256 sha = SHA256.Create())
            {
                for (int filled = 0; filled < output.Length;)
                {
                    byte[] input = new byte[previous.Length + password.Length];
                    Array.Copy(previous, input, previous.Length);
                    Array.Copy(password, 0, input, previous.Length, password.Length);
                    previous = sha.ComputeHash(input);
                    // Each round hashes iterations times in total; an iterations value of 1 or
                    // less gives a single hash.
                    for (int i = 1; i < iterations; i++) previous = sha.ComputeHash(previous);
                    // Only the bytes still missing are taken: for 48 bytes, round one supplies 32
                    // and round two 16 of its 32.
                    int n = Math.Min(previous.Length, output.Length - filled);
                    Array.Copy(previous, 0, output, filled, n);
                    filled += n;
                }
            }
            // The key takes the leading bytes and the IV the bytes right after them.
            Array.Copy(output, key, key.Length);
            Array.Copy(output, key.Length, iv, 0, iv.Length);
        }
    }

    /// <summary>Settings shared by the encryption components.</summary>
    internal abstract class CryptoSettings
    {
        /// <summary>Replace an existing output file.</summary>
        protected bool overwrite;

        /// <summary>Sets whether an existing output file is replaced.</summary>
        public void SetOverwrite(bool value) { overwrite = value; }

        /// <summary>Key size in bits of the chosen algorithm.</summary>
        public abstract int GetKeySize();

        /// <summary>Encrypts the input.</summary>
        public abstract void Encrypt();
    }

    /// <summary>
    /// Encrypts or decrypts data, a file or a stream into a file or memory with one of the
    /// algorithms 0-12, keyed by key and IV or by a password.
    /// </summary>
    internal class EncryptionContext : CryptoSettings
    {
        /// <summary>
        /// The same iteration count is used for every password derivation.
        /// </summary>
        private const int Iterations = 10;
        private int algorithm;
        private byte[] key = new byte[0];
        private byte[] iv = new byte[0];
        private byte[] inputData;
        private string inputFile = "";
        private TransferStream inputStream;
        private bool closeStream;
        private string outputFile = "";
        private byte[] outputData = new byte[0];

        public EncryptionContext(object owner, object context) { }

        /// <summary>Sets the algorithm (0-12).</summary>
        public void SetAlgorithm(int value)
        {
            // The range matches the 13 entries of the CipherSuite tables.
            if (value < 0 || value > 12) throw new ProviderException(202, "Invalid encryption algorithm.");
            algorithm = value;
        }

        /// <summary>Name of the chosen algorithm.</summary>
        public string GetAlgorithmName() { return CipherSuite.Name(algorithm); }

        /// <summary>IV size in bytes of a named algorithm.</summary>
        public int GetIvSize(string name) { return CipherSuite.IvSize(name); }

        public override int GetKeySize() { return CipherSuite.KeySize(algorithm); }

        /// <summary>Sets the IV bytes.</summary>
        public void SetIV(byte[] value) { iv = value ?? new byte[0]; }

        /// <summary>Sets the key bytes.</summary>
        public void SetKey(byte[] value) { key = value ?? new byte[0]; }

        /// <summary>Derives key and IV from a password.</summary>
        public void SetPassword(string password)
        {
            KeyDerivation derivation = new KeyDerivation();
            derivation.SetPassword(password);
            // Key and IV lengths come from the current algorithm, so SetAlgorithm must run before
            // SetPassword. For 3DES that is 24 key bytes and 8 IV bytes, 32 bytes from one SHA-256
            // round.
            key = new byte[GetKeySize() / 8];
            iv = new byte[GetIvSize(GetAlgorithmName())];
            derivation.Derive(Iterations, key, iv, false);
        }

        /// <summary>Closes the input stream after use.</summary>
        public void SetCloseStream(bool value) { closeStream = value; }

        /// <summary>Input stream.</summary>
        public void SetInputStream(TransferStream value) { inputStream = value; }

        /// <summary>Input bytes.</summary>
        public void SetInputData(byte[] value) { inputData = value; }

        /// <summary>Input file.</summary>
        public void SetInputFile(string path) { inputFile = path ?? ""; }

        /// <summary>Output file ("" = memory).</summary>
        public void SetOutputFile(string path) { outputFile = path ?? ""; }

        /// <summary>Output bytes (when no output file is set).</summary>
        public byte[] GetOutputData() { return outputData; }

        public override void Encrypt() { Run(true); }

        /// <summary>Decrypts the input.</summary>
        public void Decrypt() { Run(false); }

        private void Run(bool encrypt)
        {
            // The existing-file check runs before anything is opened or created.
            if (outputFile.Length > 0 && File.Exists(outputFile) && !overwrite)
                throw new ProviderException(608, "Output file already exists.");
            try
            {
                // Encryption and decryption always request CBC with PKCS7; suites that ignore mode
                // and padding apply their own.
                ICryptoTransform transform = CipherSuite.Create(algorithm, key, iv, CipherMode.CBC, PaddingMode.PKCS7, encrypt);
                // The input stream takes precedence, then the input bytes, then the input file.
                Stream input = inputStream != null ? (Stream)inputStream : inputData != null ? new MemoryStream(inputData) : File.OpenRead(inputFile);
                // FileMode.Create replaces the contents of any existing output file.
                Stream output = outputFile.Length > 0 ? (Stream)new FileStream(outputFile, FileMode.Create, FileAccess.Write) : new MemoryStream();
                try
                {
                    using (CryptoStream crypto = new CryptoStream(output, transform, CryptoStreamMode.Write))
                    {
                        input.CopyTo(crypto);
                        // FlushFinalBlock writes the last padded block before the memory is read;
                        // reading earlier would miss that block.
                        crypto.FlushFinalBlock();
                        MemoryStream memory = output as MemoryStream;
                        // When writing to a file, outputData keeps whatever it held before.
                        if (memory != null) outputData = memory.ToArray();
                    }
                }
                finally
                {
                    // Streams opened here are always closed, while a caller's stream is closed
                    // only when closeStream is set.
                    if (input != inputStream || closeStream) input.Dispose();
                }
            }
            catch (CryptographicException e)
            {
                // Cipher and padding failures are rethrown as ProviderException 2801; other
                // exceptions, such as file errors, pass through unchanged.
                throw new ProviderException(e, 2801, encrypt ? "Error during encryption." : "Error during decryption.");
            }
        }
    }

    /// <summary>Hex and base64 coding of bytes.</summary>
    internal class ResponseDecoder
    {
        private bool encode;
        /// <summary>
        /// Starts in hex mode (format 8).
        /// </summary>
        private int format = 8;
        private byte[] input = new byte[0];
        private byte[] output = new byte[0];

        public ResponseDecoder(object owner, object context) { }

        /// <summary>True to encode, false to decode.</summary>
        public void SetEncode(bool value) { encode = value; }

        /// <summary>Format: 8 hex, otherwise base64.</summary>
        public void SetFormat(int value) { format = value; }

        /// <summary>Input bytes.</summary>
        public void SetInput(byte[] value) { input = value ?? new byte[0]; }

        /// <summary>Output bytes.</summary>
        public byte[] GetOutput() { return output; }

        /// <summary>Runs the coding; bad input throws ProviderException.</summary>
        public void Run()
        {
            try
            {
                // Hex decoding reads the input as ASCII text, and base64 encoding produces ASCII
                // text bytes.
                if (format == 8) output = encode ? HexEncode(input, false) : HexDecode(input);
                else output = encode ? Encoding.ASCII.GetBytes(Convert.ToBase64String(input)) : Convert.FromBase64String(Encoding.ASCII.GetString(input));
            }
            catch (FormatException e)
            {
                // output is cleared so that a failed decode leaves no earlier result behind.
                output = new byte[0];
                throw new ProviderException(e, 202, "Invalid encoded data.");
            }
        }

        /// <summary>Hex text bytes -> bytes.</summary>
        public static byte[] HexDecode(byte[] hex) { return Codec.FromHex(Encoding.ASCII.GetString(hex)); }

        /// <summary>Bytes -> hex text bytes.</summary>
        public static byte[] HexEncode(byte[] data, bool upperCase)
        {
            string hex = Codec.ToHex(data);
            // Upper case is applied only on request; otherwise the text stays as Codec.ToHex
            // returned it.
            return Encoding.ASCII.GetBytes(upperCase ? hex.ToUpperInvariant() : hex);
        }
    }
}
