/*
 * Turns test hex into bytes, two digits per byte in order, ignoring spaces used to group vectors.
 */
using System;

namespace XceedSSHProtocols.Tests
{
  static class Hex
  {
    public static byte[] Bytes( string hex )
    {
      hex = hex.Replace( " ", "" );
      var bytes = new byte[ hex.Length / 2 ];
      for( int i = 0; i < bytes.Length; i++ )
        bytes[ i ] = Convert.ToByte( hex.Substring( i * 2, 2 ), 16 );
      return bytes;
    }
  }
}
