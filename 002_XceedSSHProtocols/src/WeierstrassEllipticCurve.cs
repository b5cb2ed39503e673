/*
 * Holds the domain parameters of the prime-field curves used for ECDSA as big-endian byte arrays,
 * with the three NIST curves as static instances built from hex strings. The public constructor
 * stores the arrays and works out once whether a equals -3 modulo p. Callers pass that flag on to
 * EllipticCurvePoint as aMinus3 to pick the shorter doubling formula.
 */
using System;

namespace Xceed.Utils.Math
{
  /// <summary>
  /// The domain parameters of a curve y^2 = x^3 + ax + b over the prime field p, with base point G
  /// of order n. All byte arrays are big-endian unsigned.
  /// </summary>
  public class WeierstrassEllipticCurve
  {
    // FIPS 186-4 D.1.2 / SEC 2 parameters.
    public static readonly WeierstrassEllipticCurve NistP256 = new WeierstrassEllipticCurve( "nistp256", 256,
      "ffffffff00000001000000000000000000000000ffffffffffffffffffffffff",
      "ffffffff00000001000000000000000000000000fffffffffffffffffffffffc",
      "5ac635d8aa3a93e7b3ebbd55769886bc651d06b0cc53b0f63bce3c3e27d2604b",
      "ffffffff00000000ffffffffffffffffbce6faada7179e84f3b9cac2fc632551",
      "6b17d1f2e12c4247f8bce6e563a440f277037d812deb33a0f4a13945d898c296",
      "4fe342e2fe1a7f9b8ee7eb4a7c0f9e162bce33576b315ececbb6406837bf51f5" );

    public static readonly WeierstrassEllipticCurve NistP384 = new WeierstrassEllipticCurve( "nistp384", 384,
      "fffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffeffffffff0000000000000000ffffffff",
      "fffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffeffffffff0000000000000000fffffffc",
      "b3312fa7e23ee7e4988e056be3f82d19181d9c6efe8141120314088f5013875ac656398d8a2ed19d2a85c8edd3ec2aef",
      "ffffffffffffffffffffffffffffffffffffffffffffffffc7634d81f4372ddf581a0db248b0a77aecec196accc52973",
      "aa87ca22be8b05378eb1c71ef320ad746e1d3b628ba79b9859f741e082542a385502f25dbf55296c3a545e3872760ab7",
      "3617de4a96262c6f5d9e98bf9292dc29f8f41dbd289a147ce9da3113b5f0b8c00a60b1ce1d7e819d7a431d7c90ea0e5f" );

    /// <summary>
    /// 521 bits do not fill whole bytes, so each value starts with a partly used byte, written as
    /// 00 where its high bits are all clear.
    /// </summary>
    public static readonly WeierstrassEllipticCurve NistP521 = new WeierstrassEllipticCurve( "nistp521", 521,
      "01ffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffff",
      "01fffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffc",
      "0051953eb9618e1c9a1f929a21a0b68540eea2da725b99b315f3b8b489918ef109e156193951ec7e937b1652c0bd3bb1bf073573df883d2c34f1ef451fd46b503f00",
      "01fffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffffa51868783bf2f966b7fcc0148f709a5d03bb5c9b8899c47aebb6fb71e91386409",
      "00c6858e06b70404e9cd9e3ecb662395b4429c648139053fb521f828af606b4d3dbaa14b5e77efe75928fe1dc127a2ffa8de3348b3c1856a429bf97e7e31c2e5bd66",
      "011839296a789a3bc0045c8a5fb42c7d1bd998f54449579b446817afbd17273e662c97ee72995ef42640c550b9013fad0761353c7086a272c24088be94769fd16650" );

    /// <summary>
    /// The arrays are kept as given, not copied, so later changes to them show through the
    /// properties but are not reflected in AMinus3.
    /// </summary>
    public WeierstrassEllipticCurve( string name, int hashingSize, byte[] prime, byte[] coefficientA, byte[] coefficientB,
                                     byte[] orderN, byte[] basePointGX, byte[] basePointGY )
    {
      this.Name = name;
      this.HashingSize = hashingSize;
      this.Prime = prime;
      this.CoefficientA = coefficientA;
      this.CoefficientB = coefficientB;
      this.OrderN = orderN;
      this.BasePointGX = basePointGX;
      this.BasePointGY = basePointGY;

      // a == -3 (mod p) allows the faster point doubling.
      System.Numerics.BigInteger p = Xceed.Utils.Numerics.BigInteger.FromUnsignedBigEndian( prime );
      System.Numerics.BigInteger a = Xceed.Utils.Numerics.BigInteger.FromUnsignedBigEndian( coefficientA );
      // With p = 7 and a = 4, a + 3 = 7 reduces to 0, so AMinus3 is true; reducing mod p keeps the
      // test right whether a is written as p - 3 or as a larger value.
      this.AMinus3 = Xceed.Utils.Numerics.BigInteger.Mod( a + 3, p ).IsZero;
    }

    /// <summary>
    /// Lets the static curves be written as hex; each string goes through FromHex before the public
    /// constructor runs.
    /// </summary>
    private WeierstrassEllipticCurve( string name, int hashingSize, string prime, string coefficientA, string coefficientB,
                                      string orderN, string basePointGX, string basePointGY )
      : this( name, hashingSize, FromHex( prime ), FromHex( coefficientA ), FromHex( coefficientB ),
              FromHex( orderN ), FromHex( basePointGX ), FromHex( basePointGY ) )
    {
    }

    /// <summary>
    /// Reads two hex digits per byte, first pair first, in either letter case; an odd last digit is
    /// dropped by the halving, and a non-hex pair throws FormatException.
    /// </summary>
    private static byte[] FromHex( string hex )
    {
      byte[] bytes = new byte[ hex.Length / 2 ];

      for( int i = 0; i < bytes.Length; i++ )
        bytes[ i ] = Convert.ToByte( hex.Substring( i * 2, 2 ), 16 );

      return bytes;
    }

    /// <summary>
    /// The curve identifier used in SSH algorithm names, e.g. "nistp256".
    /// </summary>
    public string Name { get; private set; }

    /// <summary>
    /// The curve size in bits, which picks the hash (256, 384 or 521).
    /// </summary>
    public int HashingSize { get; private set; }

    public byte[] Prime { get; private set; }

    public byte[] CoefficientA { get; private set; }

    public byte[] CoefficientB { get; private set; }

    /// <summary>
    /// FromOctetString derives the coordinate size of a point from the bit length of this value.
    /// </summary>
    public byte[] OrderN { get; private set; }

    public byte[] BasePointGX { get; private set; }

    public byte[] BasePointGY { get; private set; }

    /// <summary>
    /// True when a is -3 modulo p; set only by the constructor.
    /// </summary>
    public bool AMinus3 { get; private set; }
  }
}
