/*
 * Checks an AES counter-mode cipher built on CtrEncryptionAlgorithmBase against fixed known
 * answers. The input goes through TransformBlock in uneven chunks and the rest through
 * TransformFinalBlock. The result is then compared, decrypted back, and checked against a
 * wrong-sized key.
 */
using System;
using System.Security.Cryptography;
using Xceed.SSH.Protocols;
using Xunit;

namespace XceedSSHProtocols.Tests
{
  public class CtrEncryptionTests
  {
    /// <summary>
    /// A minimal concrete subclass; its key size in bits comes from the test key, 16 bytes giving
    /// 128.
    /// </summary>
    class AesCtr : CtrEncryptionAlgorithmBase
    {
      public AesCtr( int keySize ) : base( Aes.Create(), keySize, 128 ) { }
    }

    const string K128 = "2b7e151628aed2a6abf7158809cf4f3c";
    const string Ctr = "f0f1f2f3f4f5f6f7f8f9fafbfcfdfeff";
    const string Pt = "6bc1bee22e409f96e93d7e117393172aae2d8a571e03ac9c9eb76fac45af8e51"
                    + "30c81c46a35ce411e5fbc1191a0a52eff69f2445df4f9b17ad2b417be66c3710";

    // NIST SP 800-38A F.5.1 and F.5.5, then a counter that wraps from ff..ff to 00..00.
    [Theory]
    [InlineData( K128, Ctr, Pt,
      "874d6191b620e3261bef6864990db6ce9806f66b7970fdff8617187bb9fffdff5ae4df3edbd5d35e5b4f09020db03eab1e031dda2fbe03d1792170a0f3009cee" )]
    [InlineData( "603deb1015ca71be2b73aef0857d77811f352c073b6108d72d9810a30914dff4", Ctr, Pt,
      "601ec313775789a5b7a7f504bbf3d228f443e3ca4d62b59aca84e990cacaf5c52b0930daa23de94ce87017ba2d84988ddfc9c58db67aada613c2dd08457941a6" )]
    [InlineData( K128, "ffffffffffffffffffffffffffffffff", "000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000",
      "8af2860142f786f409307c1a3f7eaaac7df76b0c1ab899b33e42f047b91b546f57127d4034b1bebfaef466b9c7726fc6" )]
    public void AesCtrMatchesKnownAnswersInAnyChunksAndDecrypts( string key, string iv, string plain, string cipher )
    {
      byte[] k = Hex.Bytes( key ), pt = Hex.Bytes( plain );
      using( var alg = new AesCtr( k.Length * 8 ) )
      {
        Assert.Equal( 16, alg.CipherBlockSize );
        byte[] ct = new byte[ pt.Length ];
        alg.CurrentTransform = alg.EncryptionAlgorithm.CreateEncryptor( k, Hex.Bytes( iv ) );
        int offset = 0;
        // The chunks sum to 48 bytes and do not line up with 16-byte blocks, so the keystream
        // position must carry across calls.
        foreach( int chunk in new[] { 5, 27, 1, 15 } )
        {
          Assert.Equal( chunk, alg.CurrentTransform.TransformBlock( pt, offset, chunk, ct, offset ) );
          offset += chunk;
        }
        // Leaves 16 bytes for the 64-byte inputs and none for the 48-byte one, so an empty final
        // call must return an empty array.
        byte[] last = alg.CurrentTransform.TransformFinalBlock( pt, offset, pt.Length - offset );
        Buffer.BlockCopy( last, 0, ct, offset, last.Length );
        Assert.Equal( Hex.Bytes( cipher ), ct );

        // A fresh decryptor with the same key and counter recovers the plaintext in one call.
        using( var decryptor = alg.EncryptionAlgorithm.CreateDecryptor( k, Hex.Bytes( iv ) ) )
          Assert.Equal( pt, decryptor.TransformFinalBlock( ct, 0, ct.Length ) );

        // A key one byte short must be rejected.
        Assert.Throws<ArgumentException>( () => alg.EncryptionAlgorithm.CreateEncryptor( new byte[ k.Length - 1 ], Hex.Bytes( iv ) ) );
      }
    }
  }
}
