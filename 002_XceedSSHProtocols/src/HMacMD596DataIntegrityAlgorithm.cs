/*
 * Supplies HMAC-MD5 for SSH message integrity under the name hmac-md5-96, with a 16-byte key and a
 * MAC cut to 12 bytes.
 */
using System;
using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
  public class HMacMD596DataIntegrityAlgorithm : ISSHDataIntegrityAlgorithm
  {
    protected HMACMD5 HMACMD5Internal;

    public HMacMD596DataIntegrityAlgorithm()
    {
      this.HMACMD5Internal = new HMACMD5();
    }

    ~HMacMD596DataIntegrityAlgorithm()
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
      // Clears the hash object on either dispose path; afterwards DataIntegrityAlgorithm returns
      // null and a repeated call does nothing.
      if( this.HMACMD5Internal != null )
        this.HMACMD5Internal.Clear();
      this.HMACMD5Internal = null;
    }

    public int KeyLength
    {
      get { return 16; }
    }

    public int DigestLength
    {
      // 12 bytes is the 96-bit length the name announces, shorter than the 16-byte MD5 output.
      get { return 12; }
    }

    public KeyedHashAlgorithm DataIntegrityAlgorithm
    {
      get { return this.HMACMD5Internal; }
    }

    public override string ToString()
    {
      return "hmac-md5-96";
    }
  }
}
