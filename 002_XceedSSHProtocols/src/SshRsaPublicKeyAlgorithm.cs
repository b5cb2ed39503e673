/*
 * Gives the SSH name and the SHA-1 hash, signature formatter and verifier for RSA PKCS#1 v1.5
 * keys, each method virtual so derived types can switch the hash.
 */
using System;
using System.Security.Cryptography;

namespace Xceed.SSH.Protocols
{
  /// <summary>
  /// "ssh-rsa": PKCS#1 v1.5 signatures with SHA-1 over an RSA key. Derived types change the hash.
  /// </summary>
  public class SshRsaPublicKeyAlgorithm
  {
    public virtual HashAlgorithm CreateHashAlgorithm()
    {
      return new SHA1CryptoServiceProvider();
    }

    public virtual AsymmetricSignatureFormatter CreateSignatureFormatter( AsymmetricAlgorithm key )
    {
      RSAPKCS1SignatureFormatter signatureFormatter = new RSAPKCS1SignatureFormatter( key );
      // This name must match the hash CreateHashAlgorithm returns, so a derived type that
      // overrides one must override all three.
      signatureFormatter.SetHashAlgorithm( "SHA1" );

      return signatureFormatter;
    }

    public virtual AsymmetricSignatureDeformatter CreateSignatureVerifier( AsymmetricAlgorithm key )
    {
      RSAPKCS1SignatureDeformatter signatureDeformatter = new RSAPKCS1SignatureDeformatter( key );
      signatureDeformatter.SetHashAlgorithm( "SHA1" );

      return signatureDeformatter;
    }

    public override string ToString()
    {
      return "ssh-rsa";
    }
  }
}
