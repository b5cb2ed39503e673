/*
 * Builds a counter-mode keystream from a block cipher set to ECB with no padding, for the base
 * class's XOR transform. GenerateKeystream checks the key and IV lengths, makes an encryptor from
 * the counter cipher and passes it with the IV to the overridable CreateKeystream. The keystream
 * encrypts the counter once per block, then increments it as a big-endian number.
 */
using System;
using System.Security.Cryptography;

namespace Xceed.SSH.Protocols
{
  /// <summary>
  /// A base class that uses encrypting in counter mode to perform
  /// stream encrypting
  /// </summary>
  public abstract class CtrEncryptionAlgorithmBase : PadSymetricEncryptionAlgorithmBase
  {
    protected SymmetricAlgorithm CounterEncryptionAlgorithmInternal;

    #region Constructor

    protected CtrEncryptionAlgorithmBase( SymmetricAlgorithm counterEncryptionAlgorithm, int keySize, int blockSize )
      : base( keySize, blockSize )
    {
      if( counterEncryptionAlgorithm == null )
        throw new ArgumentNullException( "counterEncryptionAlgorithm" );

      this.CounterEncryptionAlgorithmInternal = counterEncryptionAlgorithm;
      // ECB without padding maps each counter block to exactly one keystream block, with no
      // chaining between calls.
      this.CounterEncryptionAlgorithmInternal.Mode = CipherMode.ECB;
      this.CounterEncryptionAlgorithmInternal.Padding = PaddingMode.None;

      this.CounterEncryptionAlgorithmInternal.KeySize = keySize;
      this.CounterEncryptionAlgorithmInternal.BlockSize = blockSize;
    }
    #endregion

    #region Protected types

    protected class CtrEncryptionKeystream : PadKeystream
    {
      protected ICryptoTransform m_transform;
      protected byte[] m_counter;
      protected byte[] m_currentBlockBytes;
      internal int m_currentByte;

      public CtrEncryptionKeystream( ICryptoTransform transform, byte[] iv )
      {
        this.m_transform = transform;
        // The counter is the caller's IV array itself, not a copy, so increments and the clearing
        // in Dispose show through that array.
        this.m_counter = iv;
        this.m_currentBlockBytes = new byte[iv.Length];

        // Starting past the end makes the first NextByte call encrypt the counter before any byte
        // is returned.
        this.m_currentByte = this.m_currentBlockBytes.Length;
      }

      public byte[] IV { get { return this.m_counter; } }
      public byte[] Block { get { return this.m_currentBlockBytes; } }

      public override byte NextByte()
      {
        // Increment our block position counter
        this.m_currentByte++;

        if( this.m_currentByte >= this.m_currentBlockBytes.Length )
        {
          this.m_transform.TransformBlock( this.m_counter, 0, this.m_counter.Length, this.m_currentBlockBytes, 0 );

          // Incrementing after encrypting means the first block encrypts the IV unchanged.
          CtrEncryptionKeystream.Increment( this.m_counter );
          this.m_currentByte = 0x00;
        }

        return this.m_currentBlockBytes[this.m_currentByte];
      }

      public static void Increment( byte[] bytes )
      {
        CtrEncryptionKeystream.Increment( bytes, 0, bytes.Length );
      }

      public static void Increment( byte[] bytes, int offset, int count )
      {
        // Walks back from the last byte and stops at the first one that did not wrap; e.g. 00 FF
        // becomes 01 00, and FF FF wraps to 00 00.
        for( int i = offset + count - 1 ; i >= offset ; i-- )
        {
          bytes[i]++;

          if( bytes[i] != 0 )
            break;
        }
      }

      public override void Dispose()
      {
        if( this.m_transform != null )
        {
          this.m_transform.Dispose();
          this.m_transform = null;

          Array.Clear( this.m_counter, 0, this.m_counter.Length );
          Array.Clear( this.m_currentBlockBytes, 0, this.m_currentBlockBytes.Length );

          this.m_currentByte = 0x00;
        }
      }
    }

    #endregion

    protected virtual PadKeystream CreateKeystream( ICryptoTransform transform, byte[] iv )
    {
      return new CtrEncryptionKeystream( transform, iv );
    }

    protected override PadKeystream GenerateKeystream( byte[] key, byte[] iv )
    {
      int requiredKeyLength = this.SymmetricAlgorithmInternal.KeySize / 8;
      // E.g. a 256-bit key size needs a 32-byte key, and a 128-bit block needs a 16-byte IV.
      if( key.Length != requiredKeyLength )
      {
        throw new ArgumentException( string.Format(
        "Expecting key length to be {0} bytes", requiredKeyLength ) );
      }

      if( iv.Length != this.CipherBlockSize )
      {
        throw new ArgumentException( string.Format(
          "Expecting IV length to be {0} bytes", this.CipherBlockSize ) );
      }

      ICryptoTransform encTransform = this.CounterEncryptionAlgorithmInternal.CreateEncryptor( key, iv );
      return this.CreateKeystream( encTransform, iv );
    }

    protected override void Dispose( bool explicitDispose )
    {
      // The base disposes the current transform and the pad algorithm; the counter cipher is
      // cleared only on an explicit Dispose.
      base.Dispose( explicitDispose );

      if( explicitDispose )
      {
        if( this.CounterEncryptionAlgorithmInternal != null )
        {
          this.CounterEncryptionAlgorithmInternal.Clear();
          this.CounterEncryptionAlgorithmInternal.Dispose();
          this.CounterEncryptionAlgorithmInternal = null;
        }
      }
    }
  }
}
