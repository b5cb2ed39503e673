using System;
using System.IO;
using System.Security.Cryptography;

using Xceed.Utils.Math;

namespace Xceed.SSH.Core
{
  /// <summary>
  /// One direction of the SSH packet cipher. The caller sets CurrentTransform from
  /// EncryptionAlgorithm.CreateEncryptor/CreateDecryptor; the SSH name is ToString().
  /// </summary>
  public interface ISSHEncryptionAlgorithm : IDisposable
  {
    SymmetricAlgorithm EncryptionAlgorithm { get; }

    ICryptoTransform CurrentTransform { get; set; }

    /// <summary>
    /// The cipher block size in bytes, used to align packets.
    /// </summary>
    int CipherBlockSize { get; }

    /// <summary>
    /// The IV size in bits.
    /// </summary>
    int IVSize { get; }
  }

  /// <summary>
  /// An SSH MAC: the caller sets DataIntegrityAlgorithm.Key to KeyLength bytes, hashes
  /// (sequence number, packet) and sends the first DigestLength bytes. The SSH name is ToString().
  /// </summary>
  public interface ISSHDataIntegrityAlgorithm : IDisposable
  {
    int KeyLength { get; }

    int DigestLength { get; }

    KeyedHashAlgorithm DataIntegrityAlgorithm { get; }
  }

  /// <summary>
  /// Makes the hash, the keys, the signature formatters and the wire payloads of one SSH
  /// public key type. The SSH name is ToString().
  /// </summary>
  public interface ISSHPublicKeyAlgorithm
  {
    HashAlgorithm CreateHashAlgorithm();

    AsymmetricAlgorithm CreatePublicKey( SshPublicKeyPayload publicKeyPayload );

    AsymmetricAlgorithm CreatePrivateKey( SshPublicKeyPayload publicKeyPayload, SshPrivateKeyPayload privateKeyPayload );

    AsymmetricSignatureFormatter CreateSignatureFormatter( AsymmetricAlgorithm key );

    AsymmetricSignatureDeformatter CreateSignatureVerifier( AsymmetricAlgorithm key );

    SshPublicKeyPayload CreatePublicKeyPayload();

    SshPrivateKeyPayload CreatePrivateKeyPayload();

    SshSignaturePayload CreateSignaturePayload();
  }

  public abstract class SshPublicKeyPayload
  {
  }

  public abstract class SshPrivateKeyPayload
  {
  }

  public abstract class SshSignaturePayload
  {
  }

  public class SshEcDsaPublicKeyPayload : SshPublicKeyPayload
  {
    public SshEcDsaPublicKeyPayload( WeierstrassEllipticCurve curve )
    {
      this.Curve = curve;
    }

    public WeierstrassEllipticCurve Curve { get; private set; }

    /// <summary>
    /// The public point as SEC1 octets (0x04, X, Y).
    /// </summary>
    public byte[] Q { get; set; }
  }

  public class SshEcDsaPrivateKeyPayload : SshPrivateKeyPayload
  {
    public SshEcDsaPrivateKeyPayload( WeierstrassEllipticCurve curve )
    {
      this.Curve = curve;
    }

    public WeierstrassEllipticCurve Curve { get; private set; }

    /// <summary>
    /// The private scalar d, big-endian unsigned (a leading zero byte is allowed).
    /// </summary>
    public byte[] EcDsaPrivateKey { get; set; }
  }

  public class SshEcDsaSignaturePayload : SshSignaturePayload
  {
    public SshEcDsaSignaturePayload( WeierstrassEllipticCurve curve )
    {
      this.Curve = curve;
    }

    public WeierstrassEllipticCurve Curve { get; private set; }

    /// <summary>
    /// Splits an ecdsa_signature_blob (mpint r, mpint s; RFC 5656 3.1.2) into the bodies of r
    /// and s.
    /// </summary>
    public static void DecodeBlob( byte[] blob, out byte[] r, out byte[] s )
    {
      int offset = 0;

      r = SshEcDsaSignaturePayload.ReadString( blob, ref offset );
      s = SshEcDsaSignaturePayload.ReadString( blob, ref offset );
    }

    private static byte[] ReadString( byte[] blob, ref int offset )
    {
      int length = ( blob[ offset ] << 24 ) | ( blob[ offset + 1 ] << 16 ) | ( blob[ offset + 2 ] << 8 ) | blob[ offset + 3 ];
      byte[] value = new byte[ length ];

      Buffer.BlockCopy( blob, offset + 4, value, 0, length );
      offset += 4 + length;

      return value;
    }
  }

  /// <summary>
  /// The SSH mpint wire form (RFC 4251 5): a uint32 big-endian length, then the body.
  /// </summary>
  public static class SSHMPInt
  {
    /// <summary>
    /// Writes value, which is already the mpint body (minimal two's complement, big-endian),
    /// as is: exactly 4 + value.Length bytes.
    /// </summary>
    public static void Write( byte[] value, Stream stream )
    {
      int length = value.Length;

      stream.WriteByte( ( byte )( length >> 24 ) );
      stream.WriteByte( ( byte )( length >> 16 ) );
      stream.WriteByte( ( byte )( length >> 8 ) );
      stream.WriteByte( ( byte )length );
      stream.Write( value, 0, length );
    }
  }
}
