using System;
using System.Security.Cryptography;

namespace Xceed.Utils.Numerics
{
  /// <summary>
  /// An arbitrary-precision integer for the ECDSA arithmetic. It is a class, so it can be null,
  /// and mutable (Clear, genRandomBits); the maths is handed on to System.Numerics.BigInteger.
  /// </summary>
  public class BigInteger
  {
    internal System.Numerics.BigInteger Value;

    public BigInteger()
    {
    }

    public BigInteger( int value )
    {
      this.Value = value;
    }

    public BigInteger( long value )
    {
      this.Value = value;
    }

    /// <summary>
    /// Reads value as a big-endian unsigned number.
    /// </summary>
    public BigInteger( byte[] value )
    {
      this.Value = BigInteger.FromUnsignedBigEndian( value );
    }

    internal BigInteger( System.Numerics.BigInteger value )
    {
      this.Value = value;
    }

    internal static System.Numerics.BigInteger FromUnsignedBigEndian( byte[] value )
    {
      // Little-endian with one extra zero byte on top, so the number is never negative.
      byte[] littleEndian = new byte[ value.Length + 1 ];

      for( int i = 0; i < value.Length; i++ )
        littleEndian[ i ] = value[ value.Length - 1 - i ];

      return new System.Numerics.BigInteger( littleEndian );
    }

    /// <summary>
    /// The remainder in [0, m) for a positive m.
    /// </summary>
    internal static System.Numerics.BigInteger Mod( System.Numerics.BigInteger value, System.Numerics.BigInteger m )
    {
      System.Numerics.BigInteger remainder = System.Numerics.BigInteger.Remainder( value, m );

      return ( remainder.Sign < 0 ) ? remainder + m : remainder;
    }

    internal static System.Numerics.BigInteger ModInverse( System.Numerics.BigInteger value, System.Numerics.BigInteger m )
    {
      // Extended Euclid: keeps t * value == r (mod m) until r is the gcd.
      System.Numerics.BigInteger t = System.Numerics.BigInteger.Zero;
      System.Numerics.BigInteger newT = System.Numerics.BigInteger.One;
      System.Numerics.BigInteger r = m;
      System.Numerics.BigInteger newR = BigInteger.Mod( value, m );

      while( !newR.IsZero )
      {
        System.Numerics.BigInteger quotient = System.Numerics.BigInteger.Divide( r, newR );
        System.Numerics.BigInteger temp;

        temp = t - quotient * newT;
        t = newT;
        newT = temp;

        temp = r - quotient * newR;
        r = newR;
        newR = temp;
      }

      if( !r.IsOne )
        throw new ArithmeticException( "The value has no inverse modulo the given number." );

      return BigInteger.Mod( t, m );
    }

    public static implicit operator BigInteger( int value )
    {
      return new BigInteger( value );
    }

    public static bool operator ==( BigInteger a, BigInteger b )
    {
      if( object.ReferenceEquals( a, b ) )
        return true;

      if( object.ReferenceEquals( a, null ) || object.ReferenceEquals( b, null ) )
        return false;

      return a.Value == b.Value;
    }

    public static bool operator !=( BigInteger a, BigInteger b )
    {
      return !( a == b );
    }

    public static bool operator <=( BigInteger a, BigInteger b )
    {
      return a.Value <= b.Value;
    }

    public static bool operator >=( BigInteger a, BigInteger b )
    {
      return a.Value >= b.Value;
    }

    public static BigInteger operator +( BigInteger a, BigInteger b )
    {
      return new BigInteger( a.Value + b.Value );
    }

    public static BigInteger operator *( BigInteger a, BigInteger b )
    {
      return new BigInteger( a.Value * b.Value );
    }

    /// <summary>
    /// Never negative for a positive modulus.
    /// </summary>
    public static BigInteger operator %( BigInteger a, BigInteger m )
    {
      return new BigInteger( BigInteger.Mod( a.Value, m.Value ) );
    }

    public static BigInteger operator >>( BigInteger a, int shift )
    {
      return new BigInteger( a.Value >> shift );
    }

    public override bool Equals( object obj )
    {
      BigInteger other = obj as BigInteger;

      return !object.ReferenceEquals( other, null ) && ( other.Value == this.Value );
    }

    public override int GetHashCode()
    {
      return this.Value.GetHashCode();
    }

    /// <summary>
    /// The number of significant bits of the magnitude; 0 for zero.
    /// </summary>
    public int bitCount()
    {
      byte[] bytes = System.Numerics.BigInteger.Abs( this.Value ).ToByteArray();
      int top = bytes.Length - 1;

      while( top >= 0 && bytes[ top ] == 0 )
        top--;

      if( top < 0 )
        return 0;

      int bits = top * 8;

      for( int b = bytes[ top ]; b != 0; b >>= 1 )
        bits++;

      return bits;
    }

    /// <summary>
    /// Sets this to a number drawn uniformly from [0, 2^bits).
    /// </summary>
    public void genRandomBits( int bits, RandomNumberGenerator rng )
    {
      byte[] bytes = new byte[ ( bits + 7 ) / 8 ];

      rng.GetBytes( bytes );

      if( bytes.Length > 0 )
        bytes[ 0 ] &= ( byte )( 0xFF >> ( bytes.Length * 8 - bits ) );

      this.Value = BigInteger.FromUnsignedBigEndian( bytes );
      Array.Clear( bytes, 0, bytes.Length );
    }

    public BigInteger modInverse( BigInteger n )
    {
      return new BigInteger( BigInteger.ModInverse( this.Value, n.Value ) );
    }

    public BigInteger modMul( BigInteger b, BigInteger n )
    {
      return new BigInteger( BigInteger.Mod( this.Value * b.Value, n.Value ) );
    }

    /// <summary>
    /// The big-endian bytes of a non-negative value, without leading zeros. With signByte true,
    /// a zero byte is put first when the top bit is set (the SSH mpint body). Zero gives no bytes.
    /// </summary>
    public byte[] getBytes( bool signByte )
    {
      byte[] bytes = this.Value.ToByteArray();
      int length = bytes.Length;

      // ToByteArray is minimal two's complement, little-endian: a top zero byte is a sign byte.
      if( length > 0 && bytes[ length - 1 ] == 0 && ( !signByte || length == 1 ) )
        length--;

      byte[] result = new byte[ length ];

      for( int i = 0; i < length; i++ )
        result[ i ] = bytes[ length - 1 - i ];

      return result;
    }

    /// <summary>
    /// Sets the value to zero.
    /// </summary>
    public void Clear()
    {
      this.Value = System.Numerics.BigInteger.Zero;
    }
  }
}
