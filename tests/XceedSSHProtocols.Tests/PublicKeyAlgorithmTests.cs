/*
 * Tests the RSA and ECDSA public key algorithms. RSA signatures are compared with RSA.SignData on
 * a fresh key, and the P-256 signature made with a fixed nonce is compared against a fixed blob.
 * On each curve a random key also signs twice through the payload objects. In every case
 * verification must pass, and must fail after one hash bit is flipped.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using Xceed.SSH.Core;
using Xceed.SSH.Protocols;
using Xceed.Utils.Math;
using Xunit;

namespace XceedSSHProtocols.Tests
{
  public class PublicKeyAlgorithmTests
  {
    static readonly byte[] Message = Encoding.ASCII.GetBytes( "sample" );

    // PKCS#1 v1.5 is deterministic, so the signature must equal the framework's own.
    [Theory]
    [InlineData( typeof( SshRsaPublicKeyAlgorithm ), "ssh-rsa", "SHA1" )]
    [InlineData( typeof( SshRsaSha256PublicKeyAlgorithm ), "rsa-sha2-256", "SHA256" )]
    [InlineData( typeof( SshRsaSha512PublicKeyAlgorithm ), "rsa-sha2-512", "SHA512" )]
    public void RsaSignaturesMatchTheFrameworkAndVerify( Type type, string name, string hashName )
    {
      // The cast means each listed type is, or derives from, SshRsaPublicKeyAlgorithm.
      var alg = ( SshRsaPublicKeyAlgorithm )Activator.CreateInstance( type );
      using( RSA rsa = RSA.Create() )
      {
        Assert.Equal( name, alg.ToString() );
        byte[] hash = alg.CreateHashAlgorithm().ComputeHash( Message );
        byte[] signature = alg.CreateSignatureFormatter( rsa ).CreateSignature( hash );

        // This only matches when the formatter's hash name agrees with the hash
        // CreateHashAlgorithm produced.
        Assert.Equal( rsa.SignData( Message, new HashAlgorithmName( hashName ), RSASignaturePadding.Pkcs1 ), signature );
        Assert.True( alg.CreateSignatureVerifier( rsa ).VerifySignature( hash, signature ) );
        hash[ 0 ] ^= 1;
        Assert.False( alg.CreateSignatureVerifier( rsa ).VerifySignature( hash, signature ) );
      }
    }

    // RFC 6979 A.2.5: P-256, SHA-256, message "sample", fixed k.
    const string D = "C9AFA9D845BA75166B5C215767B1D6934E50C3DB36E89B127B8A622B120F6721";
    const string Q = "04 60FED4BA255A9D31C961EB74C6356D68C049B8923B61FA6CE669622E60F29FB6"
                   + "7903FE1008B8BC99A41AE9E95628BC64F2F1B20C2D7E9F5177A3C294D4462299";
    const string K = "A6E3C57DD01ABE90086538398355DD4C3B17AA873382B0F24D6129493D8AAD60";
    /// <summary>
    /// Each half is a four-byte length of 0x21 = 33, a zero byte and 32 value bytes; the zero keeps
    /// the mpint positive because the next byte has its top bit set.
    /// </summary>
    const string Blob = "00000021 00EFD48B2AACB6A8FD1140DD9CD45E81D69D2C877B56AAF991C34D0EA84EAF3716"
                      + "00000021 00F7CB1C942D657C41D436C7A1B6E29F65F3E900DBB9AFF4064DC4AB2F843ACDA8";

    [Fact]
    public void EcDsaP256MatchesRfc6979AndRefusesATamperedHash()
    {
      var ecdsa = new SshEcDsaPublicKeyAlgorithm( WeierstrassEllipticCurve.NistP256 );
      Assert.Equal( "ecdsa-sha2-nistp256", ecdsa.ToString() );

      byte[] hash = ecdsa.CreateHashAlgorithm().ComputeHash( Message );
      // Giving k fixes the nonce, so the signature is repeatable and compared byte for byte with
      // the blob, which shows the formatter returns r and s as mpints.
      byte[] signature = ecdsa.CreateSignatureFormatter( ecdsa.CreatePrivateKey( Hex.Bytes( Q ), Hex.Bytes( D ), Hex.Bytes( K ) ) ).CreateSignature( hash );
      Assert.Equal( Hex.Bytes( Blob ), signature );

      var verifier = ecdsa.CreateSignatureVerifier( ecdsa.CreatePublicKey( Hex.Bytes( Q ) ) );
      Assert.True( verifier.VerifySignature( hash, signature ) );
      // Flips a bit in the last byte of the 32-byte hash.
      hash[ 31 ] ^= 1;
      Assert.False( verifier.VerifySignature( hash, signature ) );
    }

    // A random key and random nonces on each curve, through the payload objects.
    [Theory]
    [InlineData( "nistp256", 32 )]
    [InlineData( "nistp384", 48 )]
    [InlineData( "nistp521", 64 )]
    public void EcDsaSignVerifyRoundTripOnEachCurve( string curveName, int hashLength )
    {
      var curve = curveName == "nistp256" ? WeierstrassEllipticCurve.NistP256
                : curveName == "nistp384" ? WeierstrassEllipticCurve.NistP384 : WeierstrassEllipticCurve.NistP521;
      ISSHPublicKeyAlgorithm ecdsa = new SshEcDsaPublicKeyAlgorithm( curve );
      Assert.Equal( "ecdsa-sha2-" + curveName, ecdsa.ToString() );

      int size = curve.OrderN.Length;
      byte[] d = new byte[ size ];
      using( var rng = RandomNumberGenerator.Create() )
        rng.GetBytes( d );
      // Clearing the top byte makes d smaller than the order n on every listed curve, since each n
      // has a nonzero top byte.
      d[ 0 ] = 0;
      EllipticCurvePoint point = EllipticCurvePoint.ScalarMultiplication( curve.BasePointGX, curve.BasePointGY,
        new Xceed.Utils.Numerics.BigInteger( d ), curve.Prime, curve.CoefficientA, curve.AMinus3 );
      // getBytes(false) drops leading zeros, so a coordinate can be shorter than size; it is
      // copied right-aligned and the new array supplies the zero padding.
      byte[] x = point.X.getBytes( false ), y = point.Y.getBytes( false );
      byte[] q = new byte[ 1 + 2 * size ];
      q[ 0 ] = 4;
      Buffer.BlockCopy( x, 0, q, 1 + size - x.Length, x.Length );
      Buffer.BlockCopy( y, 0, q, 1 + 2 * size - y.Length, y.Length );

      var publicPayload = ( SshEcDsaPublicKeyPayload )ecdsa.CreatePublicKeyPayload();
      publicPayload.Q = q;
      var privatePayload = ( SshEcDsaPrivateKeyPayload )ecdsa.CreatePrivateKeyPayload();
      privatePayload.EcDsaPrivateKey = d;

      byte[] hash = ecdsa.CreateHashAlgorithm().ComputeHash( Message );
      // The expected 64 for nistp521 means a 512-bit hash serves the 521-bit curve.
      Assert.Equal( hashLength, hash.Length );
      AsymmetricAlgorithm publicKey = ecdsa.CreatePublicKey( publicPayload );
      var verifier = ecdsa.CreateSignatureVerifier( publicKey );
      // Each pass builds a fresh private key and signs again, so both signatures must verify.
      for( int i = 0; i < 2; i++ )
      {
        byte[] signature = ecdsa.CreateSignatureFormatter( ecdsa.CreatePrivateKey( publicPayload, privatePayload ) ).CreateSignature( hash );
        Assert.True( verifier.VerifySignature( hash, signature ) );
        hash[ 1 ] ^= 1;
        Assert.False( verifier.VerifySignature( hash, signature ) );
        hash[ 1 ] ^= 1;
      }
      // A key made from the public point alone has no d, so signing with it must throw an
      // ArgumentException or a subclass.
      Assert.ThrowsAny<ArgumentException>( () => ecdsa.CreateSignatureFormatter( publicKey ).CreateSignature( hash ) );
    }
  }
}
