// The checked byte moves and the typed copy and move wrappers.
using System.Collections.Generic;
using Xunit;

/// <summary>
/// Checks the checked byte moves against a shared set of size, null and overlap rules, then checks
/// that the typed copy and move wrappers count in elements and cope with a buffer overlapping
/// itself. The six checked moves run through one theory by being cast to a common delegate. Errors
/// are read both from the return value and from the value behind Module1._errno, which the tests
/// zero before each call whose error they check.
/// </summary>
public unsafe class CopyTests
{
    /// <summary>
    /// Sizes here are in bytes, unlike the element counts of the typed wrappers: the same byte
    /// results are asserted for all six functions, the int and ref moves included.
    /// </summary>
    public delegate int Checked(void* dest, ulong destSize, void* src, ulong srcSize);

    /// <summary>
    /// Each row wraps one move in the delegate so that xUnit passes it as the theory's only
    /// argument.
    /// </summary>
    public static IEnumerable<object[]> CheckedMoves() => new[]
    {
        new object[] { (Checked)Module1.CopyBytesChecked }, new object[] { (Checked)Module1.CopyUniqueStringsChecked },
        new object[] { (Checked)Module1.CopyVector3dChecked }, new object[] { (Checked)Module1.SafeMemMoveBytes },
        new object[] { (Checked)Module1.SafeMemMoveRefs }, new object[] { (Checked)Module1.SafeMemMoveInts },
    };

    [Theory]
    [MemberData(nameof(CheckedMoves))]
    public void CheckedMoveRules(Checked move)
    {
        byte* buf = stackalloc byte[] { 1, 2, 3, 4, 5, 6 };
        // Zero sizes with null pointers succeed with 0, so an empty move needs no buffers.
        Assert.Equal(0, move(null, 0, null, 0));
        *Module1._errno() = 0;
        // A null destination with a nonzero size returns 22 and also stores 22 in errno; a null
        // source gives the same 22.
        Assert.Equal(22, move(null, 4, buf, 2));
        Assert.Equal(22, *Module1._errno());
        Assert.Equal(22, move(buf, 4, null, 2));
        *Module1._errno() = 0;
        // A source size of 3 above the destination size of 2 returns 34 and sets errno to 34, and
        // buf[0] stays 1 because nothing is written.
        Assert.Equal(34, move(buf, 2, buf + 2, 3));
        Assert.Equal(34, *Module1._errno());
        Assert.Equal(1, buf[0]);
        // Overlap toward higher addresses: 4 bytes from buf go to buf+1, so 1,2,3,4,5,6 becomes
        // 1,1,2,3,4,6 rather than repeating the first byte forward.
        Assert.Equal(0, move(buf + 1, 5, buf, 4));
        Assert.Equal(new byte[] { 1, 1, 2, 3, 4, 6 }, new[] { buf[0], buf[1], buf[2], buf[3], buf[4], buf[5] });
        // Overlap toward lower addresses: bytes 1,2,3,4 at buf+1 land on buf, giving 1,2,3,4,4,6.
        Assert.Equal(0, move(buf, 6, buf + 1, 4));
        Assert.Equal(new byte[] { 1, 2, 3, 4, 4, 6 }, new[] { buf[0], buf[1], buf[2], buf[3], buf[4], buf[5] });
    }

    [Fact]
    public void SameBufferMovesOverlapAndSeparateBuffersCopy()
    {
        long* ids = stackalloc long[] { 100, 101, 102, 0 };
        // Counts are in elements, and true is passed where the buffers overlap: the ids
        // 100,101,102 shift up one slot into positions 1 to 3.
        Module1.MoveObjectIds((AcDbObjectId*)ids + 1, 3, (AcDbObjectId*)ids, 3, true);
        Assert.Equal(new long[] { 100, 100, 101, 102 }, new[] { ids[0], ids[1], ids[2], ids[3] });
        Module1.CopyObjectIdBuffer((AcDbObjectId*)ids, 4, (AcDbObjectId*)ids + 1, 3, true);
        Assert.Equal(new long[] { 100, 101, 102, 102 }, new[] { ids[0], ids[1], ids[2], ids[3] });
        int* src = stackalloc int[] { 7, 8, 9 };
        int* dst = stackalloc int[3];
        Module1.CopyInts(dst, 3, src, 3, false);
        Assert.Equal(9, dst[2]);
        // Copies 8 and 9 from src+1 into the first two slots, and dst[2] keeps the 9 from the
        // earlier copy.
        Module1.CopyIntBuffer(dst, 3, src + 1, 2, false);
        Assert.Equal(new[] { 8, 9, 9 }, new[] { dst[0], dst[1], dst[2] });
    }

    /// <summary>
    /// Checking a field of the last element proves that the count was scaled, since a count of 2
    /// read as bytes would leave p3[1].Z at 0.
    /// </summary>
    [Fact]
    public void WrappersScaleCountsByElementSize()
    {
        AcGePoint3d* p3 = stackalloc AcGePoint3d[2];
        AcGePoint3d* q3 = stackalloc AcGePoint3d[2];
        q3[1].Z = 5;
        Module1.CopyPoints3d(p3, 2, q3, 2, false);
        Assert.Equal(5, p3[1].Z);
        q3[1].Z = 6;
        Module1.CopyPoint3dBuffer(p3, 2, q3, 2, false);
        Assert.Equal(6, p3[1].Z);
        AcGeVector3d* v = stackalloc AcGeVector3d[3];
        v[0].X = 1; v[1].X = 2;
        // Moves 1 and 2 up one slot within v, giving 1,1,2.
        Module1.MoveVector3dArray(v + 1, 2, v, 2, true);
        Assert.Equal(new double[] { 1, 1, 2 }, new[] { v[0].X, v[1].X, v[2].X });
        AcGePoint2d* p2 = stackalloc AcGePoint2d[2];
        AcGePoint2d* q2 = stackalloc AcGePoint2d[2];
        q2[1].Y = 3;
        Module1.CopyPoints2d(p2, 2, q2, 2, false);
        Assert.Equal(3, p2[1].Y);
        void** ptrs = stackalloc void*[2];
        // The pointer values 1 and 2 serve only as distinct markers to compare after each copy.
        void** src = stackalloc void*[] { (void*)1, (void*)2 };
        Module1.CopyPointers(ptrs, 2, src, 2, false);
        Module1.CopyDatabases((AcDbDatabase**)ptrs, 2, (AcDbDatabase**)src, 1, true);
        Module1.CopyPointerBuffer(ptrs, 2, src, 2, false);
        Assert.True(ptrs[1] == (void*)2);
        AcDbGripData** grips = stackalloc AcDbGripData*[2];
        Module1.CopyGripDataBuffer(grips, 2, (AcDbGripData**)src, 2, false);
        Assert.True(grips[1] == (AcDbGripData*)2);
        // Moves the single pointer in grips[1] down to grips[0], so grips[0] becomes the marker 2.
        Module1.MoveUniqueStrings((AcUniqueString**)grips, 2, (AcUniqueString**)grips + 1, 1, true);
        Assert.True(grips[0] == (AcDbGripData*)2);
    }

    [Fact]
    public void ZeroCountCopiesNothingAndShortDestinationIsRefused()
    {
        Module1.CopyInts(null, 0, null, 0, false);
        Module1.MoveObjectIds(null, 0, null, 0, true);
        long* ids = stackalloc long[] { 1, 2, 3 };
        // A destination count of 2 below a source count of 3 is refused, and the ids stay 1,2,3.
        Module1.MoveObjectIds((AcDbObjectId*)ids, 2, (AcDbObjectId*)ids, 3, true);
        Assert.Equal(new long[] { 1, 2, 3 }, new[] { ids[0], ids[1], ids[2] });
        *Module1._errno() = 0;
        // The typed wrappers report a short destination through errno 34, the same code as the
        // checked moves.
        Module1.CopyPoints3d((AcGePoint3d*)ids, 1, (AcGePoint3d*)ids, 2, false);
        Assert.Equal(34, *Module1._errno());
    }
}
