/*
 * A read-only view that shares the given ByteBuffer's byte list rather than copying it.
 */
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core
{
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class ReadOnlyByteBuffer : BaseByteBuffer
  {
    public ReadOnlyByteBuffer(ByteBuffer buffer)
      : base(buffer)
    {
    }
  }
}
