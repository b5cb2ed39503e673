/*
 * Supplies HMAC-SHA512 for SSH message integrity under the name hmac-sha2-512, with a 64-byte key
 * and the full 64-byte MAC.
 */
using System;

using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
  public class HMacSha2512DataIntegrityAlgorithm : ISSHDataIntegrityAlgorithm
  {
    protected HMACSHA512 HMACSHA512Internal;

    public HMacSha2512DataIntegrityAlgorithm()
    {
      this.HMACSHA512Internal = new HMACSHA512();
    }

    ~HMacSha2512DataIntegrityAlgorithm()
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
      if( this.HMACSHA512Internal != null )
        this.HMACSHA512Internal.Clear();
      this.HMACSHA512Internal = null;
    }

    public int KeyLength
    {
      // Key and digest lengths both equal the 64-byte SHA-512 output size.
      get { return 64; }
    }

    public int DigestLength
    {
      get { return 64; }
    }

    public KeyedHashAlgorithm DataIntegrityAlgorithm
    {
      get { return this.HMACSHA512Internal; }
    }

    public override string ToString()
    {
      return "hmac-sha2-512";
    }
  }
}
