using System;

namespace Xceed.SSH
{
  /// <summary>
  /// Thrown when the host key or signature arithmetic of a key exchange fails.
  /// </summary>
  public class SSHKeyExchangeException : Exception
  {
    public SSHKeyExchangeException( string message )
      : base( message )
    {
    }
  }
}
