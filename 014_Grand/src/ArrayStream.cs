namespace Grand
{
    using System;

    /// <summary>
    /// The byte-level half of ArrayStream: raw reads and writes, growth and the buffer views.
    /// </summary>
    public abstract partial class ArrayStream : IDisposable
    {
        public long Capacity
        {
            get => _capacity;
            set
            {
                if (value < _length)
                    throw new ArgumentOutOfRangeException(nameof(value));
                if (value == _capacity)
                    return;
                var bs = new byte[value];
                Buffer.BlockCopy(_buffer, 0, bs, 0, (int)_length);
                _buffer = bs;
                _capacity = value;
            }
        }

        public void Write(byte[] buffer, int offset, int count)
        {
            long end = _position + count;
            EnsureCapacity(end);
            Buffer.BlockCopy(buffer, offset, _buffer, (int)_position, count);
            _position = end;
            if (end > _length)
                _length = end;
        }

        /// <summary>
        /// Copies at most what remains after Position and returns the count copied.
        /// </summary>
        public int Read(byte[] buffer, int offset, int count)
        {
            long n = Math.Min(count, _length - _position);
            if (n <= 0)
                return 0;
            Buffer.BlockCopy(_buffer, (int)_position, buffer, offset, (int)n);
            _position += n;
            return (int)n;
        }

        /// <summary>
        /// -1 at the end of the data.
        /// </summary>
        public int ReadByte()
        {
            if (_position >= _length)
                return -1;
            return _buffer[_position++];
        }

        public void WriteByte(byte value)
        {
            EnsureCapacity(_position + 1);
            _buffer[_position++] = value;
            if (_position > _length)
                _length = _position;
        }

        /// <summary>
        /// Bytes from Position up to the next zero byte, or to the end of the data.
        /// </summary>
        public int Find0()
        {
            long i = _position;
            while (i < _length && _buffer[i] != 0)
                i++;
            return (int)(i - _position);
        }

        public byte[] GetBuffer()
        {
            return _buffer;
        }

        public byte[] ToArray()
        {
            var bs = new byte[_length];
            Buffer.BlockCopy(_buffer, 0, bs, 0, (int)_length);
            return bs;
        }

        public void Dispose()
        {
            Close();
        }
    }
}
