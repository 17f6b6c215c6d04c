using System;
using System.IO;
using System.Security.Cryptography;

namespace App.Uploads
{
    /// <summary>
    /// Upload or download stream handle: a Stream over the wrapped stream <see cref="inner"/>.
    /// </summary>
    internal class TransferStream : Stream
    {
        /// <summary>The wrapped stream.</summary>
        public Stream inner;

        public TransferStream(Stream inner) { this.inner = inner; }

        /// <summary>True when the stream can seek.</summary>
        public bool CanSeekStream() { return inner.CanSeek; }

        /// <summary>Seeks to an absolute position.</summary>
        public void SeekTo(long position) { inner.Seek(position, SeekOrigin.Begin); }

        /// <summary>Reads until the buffer is full or the end is reached; returns the bytes read.</summary>
        public int ReadFully(byte[] buffer)
        {
            int total = 0, read;
            while (total < buffer.Length && (read = Read(buffer, total, buffer.Length - total)) > 0) total += read;
            return total;
        }

        /// <summary>Finishes the stream (writes any final data).</summary>
        public virtual void Finish() { inner.Flush(); }

        public override bool CanRead { get { return inner.CanRead; } }
        public override bool CanSeek { get { return inner.CanSeek; } }
        public override bool CanWrite { get { return inner.CanWrite; } }
        public override long Length { get { return inner.Length; } }
        public override long Position { get { return inner.Position; } set { inner.Position = value; } }
        public override void Flush() { inner.Flush(); }
        public override int Read(byte[] buffer, int offset, int count) { return inner.Read(buffer, offset, count); }
        public override long Seek(long offset, SeekOrigin origin) { return inner.Seek(offset, origin); }
        public override void SetLength(long value) { inner.SetLength(value); }
        public override void Write(byte[] buffer, int offset, int count) { inner.Write(buffer, offset, count); }

        protected override void Dispose(bool disposing)
        {
            if (disposing) inner.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>Input stream over a local file.</summary>
    internal class ReadStream : TransferStream
    {
        public ReadStream(string path) : base(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)) { }
    }

    /// <summary>Input stream over a local file, used to hash file content.</summary>
    internal class EncryptStream : TransferStream
    {
        public EncryptStream(string path) : base(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)) { }
    }

    /// <summary>
    /// Download target that decrypts what is written to it into another stream; Finish writes the
    /// final block (and fails on bad padding).
    /// </summary>
    internal class DecryptionStream : TransferStream
    {
        private readonly CryptoStream crypto;

        public DecryptionStream(TransferStream target, ICryptoTransform decryptor) : base(target)
        {
            crypto = new CryptoStream(new NonClosingStream(target), decryptor, CryptoStreamMode.Write);
        }

        public override bool CanRead { get { return false; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return true; } }
        public override void Write(byte[] buffer, int offset, int count) { crypto.Write(buffer, offset, count); }

        public override void Finish()
        {
            if (!crypto.HasFlushedFinalBlock) crypto.FlushFinalBlock();
            inner.Flush();
        }

        protected override void Dispose(bool disposing) { }

        /// <summary>Keeps the target open when the crypto stream closes.</summary>
        private sealed class NonClosingStream : TransferStream
        {
            public NonClosingStream(Stream inner) : base(inner) { }

            protected override void Dispose(bool disposing) { }
        }
    }
}
