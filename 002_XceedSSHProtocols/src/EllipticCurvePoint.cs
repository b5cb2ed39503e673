/*
 * Performs the elliptic curve point arithmetic behind the ECDSA code over a prime field p.
 * ScalarMultiplication turns big-endian byte arrays into numbers and runs the double-and-add loop
 * of ScalarMultiplicationRaw. That loop calls the private Double and Add in Jacobian coordinates,
 * so no inversion is needed per step. NormalizePoint then makes one modular inversion to return to
 * affine X and Y. Every intermediate is reduced with Mod into [0, p), which lets Add compare
 * coordinates with ==, and any value with Z = 0 is the point at infinity.
 */
using System;

using SNBigInteger = System.Numerics.BigInteger;
using BigInteger = Xceed.Utils.Numerics.BigInteger;

namespace Xceed.Utils.Math
{
  /// <summary>
  /// A point in Jacobian coordinates: (X, Y, Z) stands for the affine point (X/Z^2, Y/Z^3), and
  /// Z = 0 is the point at infinity. After NormalizePoint, X and Y are the affine coordinates.
  /// </summary>
  public struct EllipticCurvePoint
  {
    private SNBigInteger m_x;
    private SNBigInteger m_y;
    private SNBigInteger m_z;

    private EllipticCurvePoint( SNBigInteger x, SNBigInteger y, SNBigInteger z )
    {
      m_x = x;
      m_y = y;
      m_z = z;
    }

    /// <summary>
    /// The public X and Y wrap a fresh Xceed BigInteger on each read, so changing the returned
    /// object leaves the point unchanged.
    /// </summary>
    public BigInteger X
    {
      get { return new BigInteger( m_x ); }
    }

    public BigInteger Y
    {
      get { return new BigInteger( m_y ); }
    }

    /// <summary>
    /// Zeroing Z makes the value the point at infinity; as this is a struct, Clear only affects the
    /// copy it is called on.
    /// </summary>
    public void Clear()
    {
      m_x = SNBigInteger.Zero;
      m_y = SNBigInteger.Zero;
      m_z = SNBigInteger.Zero;
    }

    /// <summary>
    /// Reads an uncompressed SEC1 point (0x04, X, Y), each coordinate as long as the order n.
    /// </summary>
    public static EllipticCurvePoint FromOctetString( byte[] q, byte[] a, byte[] b, byte[] n )
    {
      // The coordinate length in bytes is the bit length of n rounded up: 256 bits give 32, so q
      // must be 65 bytes; 521 bits give 66 and 133.
      int size = ( new BigInteger( n ).bitCount() + 7 ) / 8;

      if( q.Length != 1 + 2 * size || q[ 0 ] != 0x04 )
        throw new ArgumentException( "The point is not an uncompressed point of this curve's size.", "q" );

      byte[] x = new byte[ size ];
      byte[] y = new byte[ size ];

      Buffer.BlockCopy( q, 1, x, 0, size );
      Buffer.BlockCopy( q, 1 + size, y, 0, size );

      return new EllipticCurvePoint( BigInteger.FromUnsignedBigEndian( x ), BigInteger.FromUnsignedBigEndian( y ), SNBigInteger.One );
    }

    /// <summary>
    /// k * (x, y), returned in affine coordinates.
    /// </summary>
    public static EllipticCurvePoint ScalarMultiplication( byte[] x, byte[] y, BigInteger k, byte[] p, byte[] a, bool aMinus3 )
    {
      var prime = new BigInteger( p );
      EllipticCurvePoint point = EllipticCurvePoint.ScalarMultiplicationRaw( new BigInteger( x ), new BigInteger( y ), k,
                                                                            prime, new BigInteger( a ),
                                                                            new BigInteger( 1 ), new BigInteger( 8 ), aMinus3 );

      // Z = 0 here means k * (x, y) is infinity, e.g. for k = 0, and the affine form has no value
      // for it.
      if( !EllipticCurvePoint.NormalizePoint( ref point, prime ) )
        throw new ArithmeticException( "The scalar multiplication gave the point at infinity." );

      return point;
    }

    /// <summary>
    /// k * (x, y) by double-and-add, returned in Jacobian coordinates (not normalised).
    /// </summary>
    public static EllipticCurvePoint ScalarMultiplicationRaw( BigInteger x, BigInteger y, BigInteger k, BigInteger p, BigInteger a,
                                                              BigInteger one, BigInteger eight, bool aMinus3 )
    {
      var basePoint = new EllipticCurvePoint( x.Value, y.Value, one.Value );
      // Starts at the point at infinity (Z = 0), whose X and Y are never read by Add or Double.
      var result = new EllipticCurvePoint( one.Value, one.Value, SNBigInteger.Zero );

      // Scans k from its top bit down: for k = 5 (binary 101) the result goes infinity, G, 2G, 4G,
      // 5G. For k = 0 the loop does not run and infinity comes back.
      for( int i = k.bitCount() - 1; i >= 0; i-- )
      {
        result = EllipticCurvePoint.Double( result, p.Value, a.Value, eight.Value, aMinus3 );

        if( !( ( k.Value >> i ).IsEven ) )
          result = EllipticCurvePoint.Add( result, basePoint, p.Value, a.Value, eight.Value, aMinus3 );
      }

      return result;
    }

    /// <summary>
    /// point1 + point2 in Jacobian coordinates; either may be at infinity, and they may be equal.
    /// </summary>
    public static EllipticCurvePoint AddPoint3( EllipticCurvePoint point1, EllipticCurvePoint point2, BigInteger p, BigInteger a,
                                                BigInteger one, BigInteger eight, bool aMinus3 )
    {
      return EllipticCurvePoint.Add( point1, point2, p.Value, a.Value, eight.Value, aMinus3 );
    }

    /// <summary>
    /// Converts the point to affine coordinates (Z = 1); false for the point at infinity.
    /// </summary>
    public static bool NormalizePoint( ref EllipticCurvePoint point, BigInteger p )
    {
      SNBigInteger prime = p.Value;
      // Z is reduced first, so a Z that is a nonzero multiple of p also counts as infinity.
      SNBigInteger z = BigInteger.Mod( point.m_z, prime );

      if( z.IsZero )
        return false;

      SNBigInteger zInverse = BigInteger.ModInverse( z, prime );
      SNBigInteger zInverse2 = BigInteger.Mod( zInverse * zInverse, prime );

      // Affine x = X / Z^2 and y = Y / Z^3, both taken from the single inverse of Z.
      point = new EllipticCurvePoint( BigInteger.Mod( point.m_x * zInverse2, prime ),
                                      BigInteger.Mod( point.m_y * zInverse2 * zInverse, prime ),
                                      SNBigInteger.One );
      return true;
    }

    private static EllipticCurvePoint Double( EllipticCurvePoint point, SNBigInteger p, SNBigInteger a, SNBigInteger eight, bool aMinus3 )
    {
      // A point with Y = 0 is its own negative, so doubling it, like doubling infinity, gives
      // infinity.
      if( point.m_z.IsZero || point.m_y.IsZero )
        return new EllipticCurvePoint( SNBigInteger.One, SNBigInteger.One, SNBigInteger.Zero );

      SNBigInteger x = point.m_x;
      SNBigInteger y = point.m_y;
      SNBigInteger z = point.m_z;
      SNBigInteger zz = BigInteger.Mod( z * z, p );
      SNBigInteger yy = BigInteger.Mod( y * y, p );
      SNBigInteger m;

      // M = 3X^2 + aZ^4, which for a = -3 is 3(X - Z^2)(X + Z^2).
      if( aMinus3 )
        m = BigInteger.Mod( 3 * ( x - zz ) * ( x + zz ), p );
      else
        m = BigInteger.Mod( 3 * x * x + a * zz * zz, p );

      // S = 4XY^2; then X3 = M^2 - 2S, Y3 = M(S - X3) - 8Y^4 and Z3 = 2YZ, with eight supplied by
      // the caller as 8.
      SNBigInteger s = BigInteger.Mod( 4 * x * yy, p );
      SNBigInteger x3 = BigInteger.Mod( m * m - 2 * s, p );
      SNBigInteger y3 = BigInteger.Mod( m * ( s - x3 ) - eight * yy * yy, p );
      SNBigInteger z3 = BigInteger.Mod( 2 * y * z, p );

      return new EllipticCurvePoint( x3, y3, z3 );
    }

    private static EllipticCurvePoint Add( EllipticCurvePoint point1, EllipticCurvePoint point2, SNBigInteger p, SNBigInteger a,
                                           SNBigInteger eight, bool aMinus3 )
    {
      // Infinity is the identity, so the other point comes back unchanged.
      if( point1.m_z.IsZero )
        return point2;

      if( point2.m_z.IsZero )
        return point1;

      SNBigInteger z1z1 = BigInteger.Mod( point1.m_z * point1.m_z, p );
      SNBigInteger z2z2 = BigInteger.Mod( point2.m_z * point2.m_z, p );
      // U and S bring both points' X and Y to the common denominators Z1^2 Z2^2 and Z1^3 Z2^3, so
      // equal U means equal affine x.
      SNBigInteger u1 = BigInteger.Mod( point1.m_x * z2z2, p );
      SNBigInteger u2 = BigInteger.Mod( point2.m_x * z1z1, p );
      SNBigInteger s1 = BigInteger.Mod( point1.m_y * point2.m_z * z2z2, p );
      SNBigInteger s2 = BigInteger.Mod( point2.m_y * point1.m_z * z1z1, p );

      if( u1 == u2 )
      {
        // Same x: either the same point (double it) or opposite points (infinity).
        if( s1 == s2 )
          return EllipticCurvePoint.Double( point1, p, a, eight, aMinus3 );

        return new EllipticCurvePoint( SNBigInteger.One, SNBigInteger.One, SNBigInteger.Zero );
      }

      // H = U2 - U1 and R = S2 - S1; the result is X3 = R^2 - H^3 - 2U1H^2, Y3 = R(U1H^2 - X3) -
      // S1H^3, Z3 = H Z1 Z2.
      SNBigInteger h = BigInteger.Mod( u2 - u1, p );
      SNBigInteger r = BigInteger.Mod( s2 - s1, p );
      SNBigInteger hh = BigInteger.Mod( h * h, p );
      SNBigInteger hhh = BigInteger.Mod( hh * h, p );
      SNBigInteger u1hh = BigInteger.Mod( u1 * hh, p );

      SNBigInteger x3 = BigInteger.Mod( r * r - hhh - 2 * u1hh, p );
      SNBigInteger y3 = BigInteger.Mod( r * ( u1hh - x3 ) - s1 * hhh, p );
      SNBigInteger z3 = BigInteger.Mod( h * point1.m_z * point2.m_z, p );

      return new EllipticCurvePoint( x3, y3, z3 );
    }
  }
}
