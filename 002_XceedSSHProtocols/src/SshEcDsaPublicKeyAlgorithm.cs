/*
 * Implements ECDSA for SSH over a given Weierstrass curve: it builds keys, key and signature
 * payloads and signature formatters, and names itself ecdsa-sha2- plus the curve name. Keys are
 * instances of the nested key class, which holds the curve, the public point Q, an optional
 * private scalar and an optional fixed nonce. The formatter and deformatter only forward to that
 * key's CreateSignature and VerifySignature. The hash is therefore computed elsewhere, with the
 * algorithm that CreateHashAlgorithm picks from the curve's hashing size.
 */
using System;
using System.IO;
using System.Security.Cryptography;

using Xceed.SSH;
using Xceed.SSH.Core;
using Xceed.Utils.Math;

namespace Xceed.SSH.Protocols
{
  public class SshEcDsaPublicKeyAlgorithm : ISSHPublicKeyAlgorithm
  {
    WeierstrassEllipticCurve m_ellipticCurve;

    public SshEcDsaPublicKeyAlgorithm( WeierstrassEllipticCurve ellipticCurve )
    {
      if( ellipticCurve == null )
        throw new ArgumentNullException( "ellipticCurve" );

      m_ellipticCurve = ellipticCurve;
    }

    public WeierstrassEllipticCurve EllipticCurve
    {
      get { return m_ellipticCurve; }
    }

    public HashAlgorithm CreateHashAlgorithm()
    {
      HashAlgorithm hashAlgorithm = null;
      // Hashing size picks the digest: up to 256 gives SHA-256, 257 to 384 gives SHA-384, above
      // that SHA-512; e.g. 384 maps to SHA-384 and 521 to SHA-512.
      int hashingSize = m_ellipticCurve.HashingSize;

      if( hashingSize <= 256 )
        hashAlgorithm = new SHA256CryptoServiceProvider();
      else if( hashingSize > 256 && hashingSize <= 384 )
        hashAlgorithm = new SHA384CryptoServiceProvider();
      else if( hashingSize > 384 )
        hashAlgorithm = new SHA512CryptoServiceProvider();

      return hashAlgorithm;
    }

    public AsymmetricAlgorithm CreatePublicKey( SshPublicKeyPayload publicKeyPayload )
    {
      // A payload of another algorithm makes this cast throw InvalidCastException.
      byte[] q = ((SshEcDsaPublicKeyPayload)publicKeyPayload).Q;

      return CreatePublicKey( q );
    }

    public AsymmetricAlgorithm CreatePublicKey( byte[] q )
    {
      var key = new XceedEcDsaCryptoServiceProvider( this );
      key.ImportParameters( m_ellipticCurve, q, null, null );

      return key;
    }

    public AsymmetricAlgorithm CreatePrivateKey( SshPublicKeyPayload publicKeyPayload, SshPrivateKeyPayload privateKeyPayload )
    {
      var ecDsaPublicKeyPayload = ( SshEcDsaPublicKeyPayload )publicKeyPayload;
      var ecDsaPrivateKeyPayload = ( SshEcDsaPrivateKeyPayload )privateKeyPayload;

      byte[] q = ecDsaPublicKeyPayload.Q;
      byte[] privateKey = ecDsaPrivateKeyPayload.EcDsaPrivateKey;

      // No fixed nonce is passed, so each signature draws a fresh random k.
      return CreatePrivateKey( q, privateKey, null );
    }

    /// <summary>
    /// A non-null k is used as the nonce for every signature this key makes.
    /// </summary>
    public AsymmetricAlgorithm CreatePrivateKey( byte[] q, byte[] privateKey, byte[] k )
    {
      var key = new XceedEcDsaCryptoServiceProvider( this );
      key.ImportParameters( m_ellipticCurve, q, privateKey, k );

      return key;
    }

    public AsymmetricSignatureFormatter CreateSignatureFormatter( AsymmetricAlgorithm key )
    {
      var signatureFormatter = new XceedEcDsaSignatureFormatter( key );
      // The formatter ignores this name; the digest size follows from CreateHashAlgorithm.
      signatureFormatter.SetHashAlgorithm( "SHA2" );

      return signatureFormatter;
    }

    public AsymmetricSignatureDeformatter CreateSignatureVerifier( AsymmetricAlgorithm key )
    {
      var signatureDeformatter = new XceedEcDsaSignatureDeformatter( key );
      signatureDeformatter.SetHashAlgorithm( "SHA2" );

      return signatureDeformatter;
    }

    public SshPublicKeyPayload CreatePublicKeyPayload()
    {
      return new SshEcDsaPublicKeyPayload( m_ellipticCurve );
    }

    public SshPrivateKeyPayload CreatePrivateKeyPayload()
    {
      return new SshEcDsaPrivateKeyPayload( m_ellipticCurve );
    }

    public SshSignaturePayload CreateSignaturePayload()
    {
      return new SshEcDsaSignaturePayload( m_ellipticCurve );
    }

    public override string ToString()
    {
      return "ecdsa-sha2-" + m_ellipticCurve.Name;
    }


    /// <summary>
    /// Key object holding the curve, public point Q, optional private scalar x and optional fixed
    /// nonce k; it does the signing and verifying arithmetic itself.
    /// </summary>
    public class XceedEcDsaCryptoServiceProvider : AsymmetricAlgorithm
    {
      protected SshEcDsaPublicKeyAlgorithm       SshEcDsaPublicKeyAlgorithmInternal;
      protected RandomNumberGenerator            RandomInternal;

      /// <summary>
      /// Legal sizes run from 256 to 3072 bits in steps of 64.
      /// </summary>
      private static KeySizes[]                  m_legalKeySizes = new KeySizes[] { new KeySizes( 256, 3072, 64 ) };

      private WeierstrassEllipticCurve           m_curve;
      private EllipticCurvePoint                 m_Q;
      private Xceed.Utils.Numerics.BigInteger    m_X;
      private Xceed.Utils.Numerics.BigInteger    m_K;

      public XceedEcDsaCryptoServiceProvider( SshEcDsaPublicKeyAlgorithm sshEcDsaPublicKeyAlgorithm )
      {
        this.SshEcDsaPublicKeyAlgorithmInternal = sshEcDsaPublicKeyAlgorithm;
        this.LegalKeySizesValue = m_legalKeySizes;
      }

      /// <summary>
      /// Releases the random generator and clears the stored point and scalars before the base
      /// disposes.
      /// </summary>
      protected override void Dispose( bool disposing )
      {
        if( this.RandomInternal != null )
        {
          this.RandomInternal.Dispose();
          this.RandomInternal = null;
        }

        m_Q.Clear();

        if( m_X != null )
          m_X.Clear();

        if( m_K != null )
         m_K.Clear();

        base.Dispose( disposing );
      }

      public override string KeyExchangeAlgorithm
      {
        // Returns null: this key names no key exchange algorithm.
        get { return null; }
      }

      public override string SignatureAlgorithm
      {
        get
        {
          string szSignatureAlgorithm;

          // Picks the signature identifier with the same size thresholds as CreateHashAlgorithm,
          // so the two agree.
          int hashingSize = this.SshEcDsaPublicKeyAlgorithmInternal.m_ellipticCurve.HashingSize;

          if( hashingSize <= 256 )
            szSignatureAlgorithm = @"http://www.w3.org/2001/04/xmldsig-more#ecdsa-sha256";
          else if( hashingSize > 256 && hashingSize <= 384 )
            szSignatureAlgorithm = @"http://www.w3.org/2001/04/xmldsig-more#ecdsa-sha384";
          else
            szSignatureAlgorithm = @"http://www.w3.org/2001/04/xmldsig-more#ecdsa-sha512";

          return szSignatureAlgorithm;
        }
      }

      public void ImportParameters( WeierstrassEllipticCurve curve, byte[] q, byte[] privateKey, byte[] k )
      {
        if( curve == null )
          throw new ArgumentNullException( "curve" );

        if( q == null )
          throw new ArgumentNullException( "q" );

        m_curve = curve;
        // Assigned to the backing field, so the KeySize setter's legal-size check does not run on
        // the curve's hashing size.
        this.KeySizeValue = curve.HashingSize;

        // Q arrives as an encoded point octet string and is decoded against the curve's
        // coefficients and order.
        m_Q = EllipticCurvePoint.FromOctetString( q, curve.CoefficientA, curve.CoefficientB, curve.OrderN );

        // A null privateKey or k leaves any value set by an earlier call in place.
        if( privateKey != null )
          m_X = new Xceed.Utils.Numerics.BigInteger( privateKey );

        if( k != null )
          m_K = new Xceed.Utils.Numerics.BigInteger( k );
      }

      public byte[] CreateSignature( byte[] hash )
      {
        // Signing needs the private scalar; a key built from a public payload alone has none.
        if( m_X == null )
          throw new ArgumentNullException( "Cannot create signature because the private key value has not been set." );

        var n = new Xceed.Utils.Numerics.BigInteger( m_curve.OrderN );

        Xceed.Utils.Numerics.BigInteger k;
        Xceed.Utils.Numerics.BigInteger sR;
        Xceed.Utils.Numerics.BigInteger sS;

        byte[] bytesR;
        byte[] bytesS;

        byte[] signature;

        do
        {
          if( m_K == null )
          {
            // Random bits of n's length are redrawn until 0 < k < n; e.g. a 256-bit n gives
            // 256-bit candidates, and any at least n is rejected.
            int bitCountOfK = n.bitCount();

            k = new Xceed.Utils.Numerics.BigInteger();

            // The generator is created on the first signing and kept for later signatures until
            // Dispose.
            if( this.RandomInternal == null )
              this.RandomInternal = new RNGCryptoServiceProvider();

            do
            {
              k.genRandomBits( bitCountOfK, this.RandomInternal );
            } while( k <= 0 || k >= n );
          }
          else
          {
            k = m_K;
          }


          // -----------------------------------------------------------------------------
          // Let (x1,y1) = k * G.  Let r = x1 mod n.
          // -----------------------------------------------------------------------------

          sR = EllipticCurvePoint.ScalarMultiplication( m_curve.BasePointGX, m_curve.BasePointGY,
                                                                                  k, m_curve.Prime,
                                                                                  m_curve.CoefficientA, m_curve.AMinus3 ).X % n;

          // ---------------------------------------------------------------------------
          // If r == 0, repeat.
          // ---------------------------------------------------------------------------

          if( sR == 0 )
          {
            // Zero here makes the loop condition true, since continue in a do-while jumps to the
            // test, so a new k is tried.
            sS = 0;
            continue;
          }


          // ---------------------------------------------------------------------------
          // Calculate s = k(-1) { H(m) + x * r } mod q, where k(-1) is the inverse of k mod q.
          // ---------------------------------------------------------------------------

          var messageHash = new Xceed.Utils.Numerics.BigInteger( hash );
          // s = k^-1 (e + x r) mod n, where e is the hash read as an integer; the product is
          // formed first and reduced once on the next line.
          sS = k.modInverse( n ) * ( messageHash + ( m_X * sR ) );
          sS %= n;

          // ---------------------------------------------------------------------------
          // If s == 0, repeat.
          // ---------------------------------------------------------------------------
        } while( sS == 0 );

        bytesR = sR.getBytes( true );
        bytesS = sS.getBytes( true );

        // -----------------------------------------------------------------------------
        // Let signature be FORMAT(r, s).
        // -----------------------------------------------------------------------------

        using( var signatureStream = new MemoryStream( bytesR.Length + bytesS.Length + 8 ) )
        {
          // r then s go into one stream; the initial capacity allows both values plus 8 bytes.
          SSHMPInt.Write( bytesR, signatureStream );
          SSHMPInt.Write( bytesS, signatureStream );

          signature = signatureStream.GetBuffer();
        }

        return signature;
      }

      public bool VerifySignature( byte[] hash, byte[] signatureBlob )
      {
        byte[] rBytes;
        byte[] sBytes;
        // The blob form is split into r and s, then checked by the overload below.
        SshEcDsaSignaturePayload.DecodeBlob( signatureBlob, out rBytes, out sBytes );

        return VerifySignature( hash, rBytes, sBytes );
      }

      public bool VerifySignature( byte[] hash, byte[] rBytes, byte[] sBytes )
      {
        var sR = new Xceed.Utils.Numerics.BigInteger( rBytes );
        var sS = new Xceed.Utils.Numerics.BigInteger( sBytes );

        WeierstrassEllipticCurve curve = SshEcDsaPublicKeyAlgorithmInternal.m_ellipticCurve;

        var prime = new Xceed.Utils.Numerics.BigInteger( curve.Prime );
        var coefficientA = new Xceed.Utils.Numerics.BigInteger( curve.CoefficientA );
        var n = new Xceed.Utils.Numerics.BigInteger( curve.OrderN );
        var unit = new Xceed.Utils.Numerics.BigInteger( 1 );
        var eight = new Xceed.Utils.Numerics.BigInteger( 8 );
        bool aMinus3 = curve.AMinus3;

        var messageHash = new Xceed.Utils.Numerics.BigInteger( hash );

        // The hash is cut to n's bit length by dropping low bits; e.g. a 512-bit hash with a
        // 384-bit n is shifted right by 128.
        int messageHashBitCount = messageHash.bitCount();
        int nBitCount = n.bitCount();
        if( messageHashBitCount > nBitCount )
          messageHash = messageHash >> ( messageHashBitCount - nBitCount );

        // Reduces the truncated hash into the range 0 to n-1.
        messageHash %= n;

        // w = s^-1 mod n; then u1 = e w and u2 = r w, both mod n.
        Xceed.Utils.Numerics.BigInteger sWInv = sS.modInverse( n );

        Xceed.Utils.Numerics.BigInteger u1 = messageHash.modMul( sWInv, n );
        Xceed.Utils.Numerics.BigInteger u2 = sR.modMul( sWInv, n );

        var basePointGX = new Xceed.Utils.Numerics.BigInteger( curve.BasePointGX );
        var basePointGY = new Xceed.Utils.Numerics.BigInteger( curve.BasePointGY );

        // The point u1 G + u2 Q is built from two scalar multiplications and one addition.
        EllipticCurvePoint p1 = EllipticCurvePoint.ScalarMultiplicationRaw( basePointGX, basePointGY,
                                                                            u1,
                                                                            prime, coefficientA,
                                                                            unit, eight, aMinus3 );

        EllipticCurvePoint p2 = EllipticCurvePoint.ScalarMultiplicationRaw( m_Q.X, m_Q.Y,
                                                                            u2,
                                                                            prime, coefficientA,
                                                                            unit, eight, aMinus3 );

        EllipticCurvePoint p3 = EllipticCurvePoint.AddPoint3( p1, p2,
                                                              prime, coefficientA,
                                                              unit, eight, aMinus3 );

        // If normalizing the sum fails, verification throws rather than returning false.
        if( !EllipticCurvePoint.NormalizePoint( ref p3, prime ) )
          throw new SSHKeyExchangeException( "Cannot normalize point after scalar multiplication" );

        // The signature holds when the point's x, reduced mod n, equals r.
        return ( ( p3.X % n ) == sR );
      }

      public override void FromXmlString( string xmlString )
      {
        // XML import and export are not supported for this key.
        throw new NotSupportedException();
      }

      public override string ToXmlString( bool includePrivateParameters )
      {
        throw new NotSupportedException();
      }
    }

    protected class XceedEcDsaSignatureDeformatter : AsymmetricSignatureDeformatter
    {
      private SshEcDsaPublicKeyAlgorithm.XceedEcDsaCryptoServiceProvider m_key;

      public XceedEcDsaSignatureDeformatter( AsymmetricAlgorithm key )
      {
        this.SetKey( key );
      }

      public override void SetKey( AsymmetricAlgorithm key )
      {
        // A key of any other class makes this cast throw InvalidCastException.
        m_key = ( SshEcDsaPublicKeyAlgorithm.XceedEcDsaCryptoServiceProvider )key;
      }

      /// <summary>
      /// Ignored: the key verifies a hash that was computed before this call.
      /// </summary>
      public override void SetHashAlgorithm( string strName )
      {
      }

      /// <summary>
      /// Expects the SSH signature blob, which the key decodes into r and s.
      /// </summary>
      public override bool VerifySignature( byte[] rgbHash, byte[] rgbSignature )
      {
        return m_key.VerifySignature( rgbHash, rgbSignature );
      }
    }

    protected class XceedEcDsaSignatureFormatter : AsymmetricSignatureFormatter
    {
      private SshEcDsaPublicKeyAlgorithm.XceedEcDsaCryptoServiceProvider m_key;

      public XceedEcDsaSignatureFormatter( AsymmetricAlgorithm key )
      {
        this.SetKey( key );
      }

      public override void SetKey( AsymmetricAlgorithm key )
      {
        m_key = ( SshEcDsaPublicKeyAlgorithm.XceedEcDsaCryptoServiceProvider )key;
      }

      /// <summary>
      /// Ignored; the hash arrives already computed.
      /// </summary>
      public override void SetHashAlgorithm( string strName )
      {
      }

      public override byte[] CreateSignature( byte[] rgbHash )
      {
        // Returns r and s as written by the key's CreateSignature.
        return m_key.CreateSignature( rgbHash );
      }
    }
  }
}
