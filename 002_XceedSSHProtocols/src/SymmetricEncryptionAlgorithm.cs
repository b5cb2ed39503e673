/*
 * Holds a .NET SymmetricAlgorithm, the transform currently in use and the cipher block size in
 * bytes, and releases them together on Dispose or finalization.
 */
using System;
using System.Security.Cryptography;
using Xceed.SSH.Core;

namespace Xceed.SSH.Protocols
{
  /// <summary>
  /// An abstract base class for any algorithm that derive from a .NET SymetricAlgorithm.
  /// </summary>
  public abstract class SymmetricEncryptionAlgorithm : ISSHEncryptionAlgorithm
  {
    protected SymmetricAlgorithm SymmetricAlgorithmInternal;
    protected ICryptoTransform TransformInternal;
    protected int CipherBlockSizeInternal;

    #region ISSHEncryptionAlgorithm Members

    public SymmetricAlgorithm EncryptionAlgorithm
    {
      get { return this.SymmetricAlgorithmInternal; }
    }

    public ICryptoTransform CurrentTransform
    {
      get { return this.TransformInternal; }
      // Set from outside; this class only disposes whatever transform is stored here.
      set { this.TransformInternal = value; }
    }

    public int CipherBlockSize
    {
      get { return this.CipherBlockSizeInternal; }
    }

    public int IVSize
    {
        
      // BlockSize is in bits, so a 16-byte block reports 128 here.
      get { return this.SymmetricAlgorithmInternal.BlockSize; }
    }
    #endregion

    #region Destructor
    ~SymmetricEncryptionAlgorithm()
    {
      this.Dispose( false );
    }
    #endregion

    #region IDisposable Members

    public void Dispose()
    {
      this.Dispose( true );
      GC.SuppressFinalize( this );
    }

    #endregion
    #region Protected methods

    protected virtual void Dispose( bool explicitDispose )
    {
      // The current transform is disposed only while the algorithm is still set; both fields are
      // nulled either way, so a repeated call does nothing.
      if( this.SymmetricAlgorithmInternal != null )
      {
        if( this.TransformInternal != null )
          this.TransformInternal.Dispose();

        this.SymmetricAlgorithmInternal.Clear();
      }

      this.TransformInternal = null;
      this.SymmetricAlgorithmInternal = null;
    }

    #endregion
  }
}
