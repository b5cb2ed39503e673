/*
 * Supplies HMAC-MD5 for SSH message integrity under the name hmac-md5, with a 16-byte key and the
 * full 16-byte MAC.
 */
using System;

using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
    public class HMacMD5DataIntegrityAlgorithm : ISSHDataIntegrityAlgorithm
    {
        protected HMACMD5 HMACMD5Internal;

        public HMacMD5DataIntegrityAlgorithm()
        {
            this.HMACMD5Internal = new HMACMD5();
        }

        ~HMacMD5DataIntegrityAlgorithm()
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
            // Runs from both Dispose and the finalizer; a second call finds the field null and
            // does nothing, and DataIntegrityAlgorithm then returns null.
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
            // Full MD5 output length, unlike the 12 bytes of the -96 variant.
            get { return 16; }
        }

        public KeyedHashAlgorithm DataIntegrityAlgorithm
        {
            get { return this.HMACMD5Internal; }
        }

        public override string ToString()
        {
            return "hmac-md5";
        }
    }
}
