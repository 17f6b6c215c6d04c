namespace App.Uploads {
    internal class CbcCipher : SymmetricCipherBase {

        /// <summary>
        /// Sentinel mode value; when ModeValue equals it, both factory methods return an
        /// EcbTransform built from the key alone and ignore the IV.
        /// </summary>
        private const System.Security.Cryptography.CipherMode BlockByBlockMode = (System.Security.Cryptography.CipherMode)7;

        public CbcCipher() {
            // Legal keys run from 128 to 256 bits in steps of 64, so 128, 192 and 256 are
            // accepted.
            LegalKeySizesValue = new System.Security.Cryptography.KeySizes[] {
                new System.Security.Cryptography.KeySizes(128,256,64)
            };
            LegalBlockSizesValue = new System.Security.Cryptography.KeySizes[] {
                new System.Security.Cryptography.KeySizes(128,128,0)
            };
            BlockSizeValue = 128;
            FeedbackSizeValue = 128;
            KeySizeValue = 256;
            ModeValue = System.Security.Cryptography.CipherMode.CBC;
            PaddingValue = System.Security.Cryptography.PaddingMode.None;
        }

        public override void GenerateKey() {
            // Key length in bytes comes from the current key size, so the default 256 bits gives
            // 32 random bytes.
            SetKey(RandomSource.GetBytes(KeySizeValue / 8));
        }

        public override void GenerateIV() {
            // The IV spans one block: 128 bits divided by 8 gives 16 bytes.
            SetIV(RandomSource.GetBytes(BlockSizeValue / 8));
        }

        public override System.Security.Cryptography.ICryptoTransform CreateDecryptor(byte[] rgbKey, byte[] rgbIV) {
            if (ModeValue == BlockByBlockMode) {
                return new EcbTransform(rgbKey,false);
            } else {
                // Mode, padding and feedback size are read now, so later property changes do not
                // affect this transform.
                return new Decryptor(rgbKey,rgbIV,ModeValue,PaddingValue,FeedbackSizeValue);
            }
        }

        public override System.Security.Cryptography.ICryptoTransform CreateEncryptor(byte[] rgbKey, byte[] rgbIV) {
            if (ModeValue == BlockByBlockMode) {
                // The true flag selects encryption, matching the false flag used for decryption.
                return new EcbTransform(rgbKey,true);
            } else {
                return new Encryptor(rgbKey,rgbIV,ModeValue,PaddingValue,FeedbackSizeValue);
            }
        }
    }
}
