/*
 * Supplies HMAC-SHA256 for SSH message integrity under the name hmac-sha2-256, with a 32-byte key
 * and the full 32-byte MAC.
 */
using System;

using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
  public class HMacSha2256DataIntegrityAlgorithm : ISSHDataIntegrityAlgorithm
  {
    protected HMACSHA256 HMACSHA256Internal;

    public HMacSha2256DataIntegrityAlgorithm()
    {
      this.HMACSHA256Internal = new HMACSHA256();
    }

    ~HMacSha2256DataIntegrityAlgorithm()
    {
      this.Dispose( false );
    }

    public void Dispose()
    {
      this.Dispose( true );
      GC.SuppressFinalize( this );
    }

    protected virtual void Dispose( bool explicitDispose )
    {
      // Runs from both Dispose and the finalizer; afterwards DataIntegrityAlgorithm returns null
      // and a repeated call does nothing.
      if( this.HMACSHA256Internal != null )
        this.HMACSHA256Internal.Clear();
      this.HMACSHA256Internal = null;
    }

    public int KeyLength
    {
      get { return 32; }
    }

    public int DigestLength
    {
      // Full SHA-256 output, unlike the 12 bytes of the -96 variant.
      get { return 32; }
    }

    public KeyedHashAlgorithm DataIntegrityAlgorithm
    {
      get { return this.HMACSHA256Internal; }
    }

    public override string ToString()
    {
      return "hmac-sha2-256";
    }
  }
}
