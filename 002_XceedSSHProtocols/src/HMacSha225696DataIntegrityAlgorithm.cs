/*
 * Supplies HMAC-SHA256 for SSH message integrity under the name hmac-sha2-256-96, with a 32-byte
 * key and a MAC cut to 12 bytes.
 */
using System;

using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
  public class HMacSha225696DataIntegrityAlgorithm : ISSHDataIntegrityAlgorithm
  {
    protected HMACSHA256 HMACSHA256Internal;

    public HMacSha225696DataIntegrityAlgorithm()
    {
      this.HMACSHA256Internal = new HMACSHA256();
    }

    ~HMacSha225696DataIntegrityAlgorithm()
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
      if( this.HMACSHA256Internal != null )
        this.HMACSHA256Internal.Clear();
      // After this, DataIntegrityAlgorithm returns null and a repeated call does nothing.
      this.HMACSHA256Internal = null;
    }

    public int KeyLength
    {
      // 32 bytes matches the SHA-256 output size.
      get { return 32; }
    }

    public int DigestLength
    {
      // 96 bits of the 32-byte SHA-256 output.
      get { return 12; }
    }

    public KeyedHashAlgorithm DataIntegrityAlgorithm
    {
      get { return this.HMACSHA256Internal; }
    }

    public override string ToString()
    {
      return "hmac-sha2-256-96";
    }
  }
}
