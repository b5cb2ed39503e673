/*
 * Supplies HMAC-SHA1 for SSH message integrity under the name hmac-sha1-96, with a 20-byte key and
 * a MAC cut to 12 bytes.
 */
using System;

using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
  public class HMacSha196DataIntegrityAlgorithm : ISSHDataIntegrityAlgorithm
  {
    protected HMACSHA1 HMACSHA1Internal;

    public HMacSha196DataIntegrityAlgorithm()
    {
      this.HMACSHA1Internal = new HMACSHA1();
    }

    ~HMacSha196DataIntegrityAlgorithm()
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
      // A repeated call finds the field null and does nothing.
      if( this.HMACSHA1Internal != null )
        this.HMACSHA1Internal.Clear();
      this.HMACSHA1Internal = null;
    }

    public int KeyLength
    {
      // 20 bytes matches the SHA-1 output size.
      get { return 20; }
    }

    public int DigestLength
    {
      // 96 bits, shorter than the 20-byte SHA-1 output.
      get { return 12; }
    }

    public KeyedHashAlgorithm DataIntegrityAlgorithm
    {
      get { return this.HMACSHA1Internal; }
    }

    public override string ToString()
    {
      return "hmac-sha1-96";
    }
  }
}
