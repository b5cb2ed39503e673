/*
 * Wraps a subclass's keystream as a SymmetricAlgorithm whose transforms XOR each data byte with
 * the next keystream byte. The base constructor builds that algorithm through the overridable
 * CreatePadSymmetricAlgorithm. Each CreateEncryptor or CreateDecryptor call asks the subclass's
 * GenerateKeystream for a fresh keystream and wraps it in a PadCryptoTransform, which owns it and
 * disposes it.
 */
using System;
using System.Security.Cryptography;

namespace Xceed.SSH.Protocols
{
  /// <summary>
  /// A base class that uses the encrypting keystream in padding mode to
  /// perform stream encryption and decryption.
  /// </summary>
  public abstract class PadSymetricEncryptionAlgorithmBase : SymmetricEncryptionAlgorithm
  {
    #region Protected types

    /// <summary>
    /// Source of keystream bytes; each NextByte call advances it by one byte.
    /// </summary>
    protected abstract class PadKeystream : IDisposable
    {
      public abstract byte NextByte();
      public abstract void Dispose();
    }

    protected class PadSymetricManaged : SymmetricAlgorithm
    {
      protected PadSymetricEncryptionAlgorithmBase ParentInternal;

      public PadSymetricManaged( PadSymetricEncryptionAlgorithmBase parent, int keySize, int blockSize )
      {
        this.ParentInternal = parent;
        this.KeySizeValue = keySize;
        this.BlockSizeValue = blockSize;
      }

      public override ICryptoTransform CreateDecryptor( byte[] rgbKey, byte[] rgbIV )
      {
        // XOR with the same keystream undoes itself, so decryption uses the encryptor.
        return this.CreateEncryptor( rgbKey, rgbIV );
      }

      public override ICryptoTransform CreateEncryptor( byte[] rgbKey, byte[] rgbIV )
      {
        // Each call asks the parent for a new keystream from this key and IV; the block size
        // passed on is in bytes, e.g. 128 bits gives 16.
        return new PadCryptoTransform( this.ParentInternal.GenerateKeystream( rgbKey, rgbIV ), this.BlockSize / 8 );
      }

      public override void GenerateIV()
      {
        throw new NotSupportedException( "GenerateIV(): Unsupported call." );
      }

      public override void GenerateKey()
      {
        throw new NotSupportedException( "GenerateKey(): Unsupported call." );
      }
    }

    protected class PadCryptoTransform : ICryptoTransform
    {
      protected PadKeystream KeystreamInternal;

      public PadCryptoTransform( PadKeystream keyStream, int blockSizeInBytes )
      {
        this.InputBlockSize = blockSizeInBytes;
        this.KeystreamInternal = keyStream;
      }

      public bool CanReuseTransform
      {
        // The keystream position moves with every byte, so the transform cannot be restarted.
        get { return false; }
      }

      public bool CanTransformMultipleBlocks
      {
        get { return true; }
      }

      public int InputBlockSize
      {
        get;
        private set;
      }

      public int OutputBlockSize
      {
        get { return this.InputBlockSize; }
      }

      public virtual int TransformBlock( byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset )
      {
        // Any count works, not only whole blocks, since each byte consumes one keystream byte;
        // e.g. 5 bytes advance the keystream by 5.
        for( int i = 0; i < inputCount; i++ )
        {
          outputBuffer[outputOffset + i] = ( byte )( inputBuffer[inputOffset + i] ^ this.KeystreamInternal.NextByte() );
        }

        return inputCount;
      }

      public virtual byte[] TransformFinalBlock( byte[] inputBuffer, int inputOffset, int inputCount )
      {
        // Output is exactly inputCount bytes; a count of 0 returns an empty array and leaves the
        // keystream where it was.
        byte[] outputBytes = new byte[inputCount];

        this.TransformBlock( inputBuffer, inputOffset, inputCount, outputBytes, 0 );

        return outputBytes;
      }


      public void Dispose()
      {
        if( this.KeystreamInternal != null )
        {
          this.KeystreamInternal.Dispose();
          this.KeystreamInternal = null;
        }
      }
    }
    

    #endregion

    #region Constructor

    protected PadSymetricEncryptionAlgorithmBase( int keySize, int blockSize )
    {
      // This runs inside the base constructor, before any subclass constructor body, so an
      // override must not rely on subclass fields.
      this.SymmetricAlgorithmInternal = this.CreatePadSymmetricAlgorithm( this, keySize, blockSize );
      this.CipherBlockSizeInternal = this.SymmetricAlgorithmInternal.BlockSize / 8;
    }
    #endregion


    protected virtual SymmetricAlgorithm CreatePadSymmetricAlgorithm( PadSymetricEncryptionAlgorithmBase parent, int keySize, int blockSize )
    {
      return new PadSymetricManaged( parent, keySize, blockSize );
    }

    #region Abstract method

    protected abstract PadKeystream GenerateKeystream( byte[] key, byte[] iv );

    #endregion
  }
}
