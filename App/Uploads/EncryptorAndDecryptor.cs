/*
 * Wraps a 16-byte block cipher: Encryptor always runs the forward cipher, while Decryptor chooses
 * the forward or inverse cipher by chaining mode. Each constructor expands the key once with
 * BlockCipherCore.ExpandKey, which returns the round count and fills one of two 64-word subkey
 * arrays; the overridden block method then transforms the base class's block with those subkeys.
 */
using System.Security.Cryptography;

namespace App.Uploads {
  /// <exclude/>
  internal sealed class Encryptor : BlockTransformBase {
    private  uint[] subkeys = new uint[64];
    /// <summary>
    /// Placeholder until the constructor stores the count ExpandKey returns.
    /// </summary>
    private int rounds=10;

    internal Encryptor(byte[] key, byte[] iv, System.Security.Cryptography.CipherMode cipherMode,System.Security.Cryptography.PaddingMode paddingMode, int securityLevel) : base(iv, 16, 16, cipherMode,paddingMode, securityLevel) {
      // The fourth argument receives the encryption subkeys kept here; the fifth is a scratch
      // array that is discarded.
      rounds=BlockCipherCore.ExpandKey(key, 0, key.Length, subkeys,new uint[64]);
      ar=true;
      at = true;
    }
    /// <exclude/>
    protected override void EncryptBlock(){
      BlockCipherCore.EncryptBlock(block, subkeys, rounds);
    }
  }

  /// <exclude/>
  internal sealed class Decryptor : ModalBlockBase 
  {
    /// <summary>
    /// A value outside CipherMode's named members, treated like CFB and OFB.
    /// </summary>
    private const System.Security.Cryptography.CipherMode InterleavedCfb = (System.Security.Cryptography.CipherMode)6;
    private  uint[] subkeys = new uint[64];
    private int rounds=10;
    internal Decryptor(byte[] key, byte[] iv, System.Security.Cryptography.CipherMode cipherMode, System.Security.Cryptography.PaddingMode paddingMode, int securityLevel) : base(iv, 16, 16, cipherMode, paddingMode,securityLevel) {
      // CFB, OFB and mode 6 decrypt by running the forward cipher, so they keep the encryption
      // subkeys; other modes keep the inverse subkeys from the fifth argument.
      if (chainingMode == System.Security.Cryptography.CipherMode.CFB || chainingMode == System.Security.Cryptography.CipherMode.OFB || chainingMode == InterleavedCfb) {
        rounds = BlockCipherCore.ExpandKey(key, 0, key.Length, subkeys, new uint[64]);
      } 
      else { rounds = BlockCipherCore.ExpandKey(key, 0, key.Length, new uint[64], subkeys); }
      ar=true;
      at = true;
    }
    /// <exclude/>
    protected override void TransformBlock() {
      // Must match the constructor's choice, since pairing a cipher direction with the other
      // direction's subkeys gives wrong output.
      if (chainingMode == System.Security.Cryptography.CipherMode.CFB || chainingMode == System.Security.Cryptography.CipherMode.OFB || chainingMode == InterleavedCfb) {
        BlockCipherCore.EncryptBlock(block, subkeys, rounds);
      }
      else {
        BlockCipherCore.DecryptBlock(block, subkeys, rounds);
      }
    }
  }

} //namespace
