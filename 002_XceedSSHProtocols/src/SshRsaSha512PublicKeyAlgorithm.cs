/*
 * Specializes the RSA algorithm to sign and verify with PKCS#1 v1.5 over SHA-512, under the SSH
 * name rsa-sha2-512.
 */
using System;
using System.Security.Cryptography;

namespace Xceed.SSH.Protocols
{
  public class SshRsaSha512PublicKeyAlgorithm : SshRsaPublicKeyAlgorithm
  {
    #region SshRsaPublicKeyAlgorithm impl.

    public override HashAlgorithm CreateHashAlgorithm()
    {
      // Digest used for the data to be signed; it must match the SHA512 name given to the
      // formatter and verifier below.
      return new SHA512CryptoServiceProvider();
    }

    public override AsymmetricSignatureFormatter CreateSignatureFormatter( AsymmetricAlgorithm key )
    {
      RSAPKCS1SignatureFormatter signatureFormatter = new RSAPKCS1SignatureFormatter( key );
      // The name selects the digest identifier encoded into the signature.
      signatureFormatter.SetHashAlgorithm( "SHA512" );

      return signatureFormatter;
    }

    public override AsymmetricSignatureDeformatter CreateSignatureVerifier( AsymmetricAlgorithm key )
    {
      RSAPKCS1SignatureDeformatter signatureDeformatter = new RSAPKCS1SignatureDeformatter( key );
      signatureDeformatter.SetHashAlgorithm( "SHA512" );

      return signatureDeformatter;
    }

    #endregion
    #region Object overrides

    public override string ToString()
    {
      return "rsa-sha2-512";
    }

    #endregion
  }
}
