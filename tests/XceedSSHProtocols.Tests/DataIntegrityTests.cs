/*
 * Checks that each SSH HMAC type reports its name, key length and digest length, and that its
 * keyed hash of a fixed message, cut to DigestLength bytes, equals the expected value.
 */
using System;
using System.Linq;
using System.Text;
using Xceed.SSH.Core;
using Xceed.SSH.Protocols;
using Xunit;

namespace XceedSSHProtocols.Tests
{
  public class DataIntegrityTests
  {
    // RFC 2202 / RFC 4231 test case 2 (key "Jefe"); the MAC sent is the first DigestLength bytes.
    [Theory]
    [InlineData( typeof( HMacMD5DataIntegrityAlgorithm ), "hmac-md5", 16, 16, "750c783e6ab0b503eaa86e310a5db738" )]
    [InlineData( typeof( HMacMD596DataIntegrityAlgorithm ), "hmac-md5-96", 16, 12, "750c783e6ab0b503eaa86e31" )]
    [InlineData( typeof( HMacSha196DataIntegrityAlgorithm ), "hmac-sha1-96", 20, 12, "effcdf6ae5eb2fa2d27416d5" )]
    [InlineData( typeof( HMacSha2256DataIntegrityAlgorithm ), "hmac-sha2-256", 32, 32, "5bdcc146bf60754e6a042426089575c75a003f089d2739839dec58b964ec3843" )]
    [InlineData( typeof( HMacSha225696DataIntegrityAlgorithm ), "hmac-sha2-256-96", 32, 12, "5bdcc146bf60754e6a042426" )]
    [InlineData( typeof( HMacSha2512DataIntegrityAlgorithm ), "hmac-sha2-512", 64, 64,
      "164b7a7bfcf819e2e395fbe73b56e0a387bd64222e831fd610270cd7ea2505549758bf75c05a994a6d034f65f8f0e6fdcaeab1a34d4a6b4b636e070a38bce737" )]
    public void HmacNamesLengthsAndValues( Type type, string name, int keyLength, int digestLength, string expected )
    {
      // Each type needs a public parameterless constructor; the using disposes it through the
      // interface.
      using( var mac = ( ISSHDataIntegrityAlgorithm )Activator.CreateInstance( type ) )
      {
        Assert.Equal( name, mac.ToString() );
        Assert.Equal( keyLength, mac.KeyLength );
        Assert.Equal( digestLength, mac.DigestLength );

        // The four-byte key is shorter than KeyLength, so the test relies on the hash accepting
        // it.
        mac.DataIntegrityAlgorithm.Key = Encoding.ASCII.GetBytes( "Jefe" );
        byte[] full = mac.DataIntegrityAlgorithm.ComputeHash( Encoding.ASCII.GetBytes( "what do ya want for nothing?" ) );
        // For the -96 names only 12 bytes are kept, so their expected values are prefixes of the
        // full ones, e.g. hmac-md5-96 against hmac-md5.
        Assert.Equal( Hex.Bytes( expected ), full.Take( mac.DigestLength ).ToArray() );
      }
    }
  }
}
