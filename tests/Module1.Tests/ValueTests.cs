// MapReal maths, id and handle words, swaps and slot accessors.
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Every test hands the addresses of stack locals to Module1's pointer-based members, so the class
/// is unsafe. The assembly attribute above turns off parallel runs for the whole test assembly.
/// </summary>
public unsafe class ValueTests
{
    /// <summary>
    /// Wraps a double in a MapReal so that a test can take its address.
    /// </summary>
    static MapReal R(double v) => new MapReal { Value = v };

    [Fact]
    public void TolerantComparisons()
    {
        // near is 5e-10 from two and apart is 2e-9 from it. The assertions put the equality
        // tolerance between those gaps: 5e-10 counts as equal and 2e-9 does not. Two positive
        // infinities also compare equal.
        MapReal two = R(2.0), near = R(2.0000000005), apart = R(2.000000002), inf = R(double.PositiveInfinity), inf2 = R(double.PositiveInfinity);
        Assert.True(Module1.IsRealEqual(&two, &near));
        Assert.False(Module1.IsRealEqual(&two, &apart));
        Assert.True(Module1.IsRealEqual(&inf, &inf2));
        Assert.False(Module1.IsRealNotEqual(&two, &near));
        Assert.True(Module1.IsRealNotEqual(&two, &apart));
        Assert.True(Module1.IsRealEqualToValue(&two, 2.0000000005));
        Assert.True(Module1.IsRealEqualValue(&two, 2.0000000005));
        Assert.False(Module1.IsRealEqualValue(&two, 2.000000002));
        // The ordering tests are strict beyond the tolerance. near is neither less nor greater
        // than two, but it passes both the or-equal tests.
        Assert.False(Module1.IsRealLess(&two, &near));
        Assert.True(Module1.IsRealLess(&two, &apart));
        Assert.False(Module1.IsRealGreater(&near, &two));
        Assert.True(Module1.IsRealGreater(&apart, &two));
        Assert.True(Module1.IsRealGreaterOrEqual(&two, &near));
        Assert.False(Module1.IsRealGreaterOrEqual(&two, &apart));
        Assert.True(Module1.IsRealLessOrEqual(&near, &two));
        Assert.False(Module1.IsRealLessOrEqual(&apart, &two));
        Assert.True(Module1.IsRealGreaterOrEqual(&inf, &inf2));
        // The zero band's edge lies between 1e-9, which counts as zero, and 2e-9, which does not.
        MapReal tiny = R(1e-9), small = R(2e-9);
        Assert.False(Module1.IsRealNonZero(&tiny));
        Assert.True(Module1.IsRealNonZero(&small));
    }

    [Fact]
    public void MinMaxKeepTheFirstWhenIndistinguishable()
    {
        // result is an output slot. MaxReal and MinReal write into it and return its address, so
        // ->Value reads the chosen value. When the two inputs are within tolerance, the first
        // argument wins: Max(two, near) is 2.0 and Min(near, two) is 2.0000000005.
        MapReal two = R(2.0), near = R(2.0000000005), three = R(3.0), result;
        Assert.Equal(2.0, Module1.MaxReal(&result, &two, &near)->Value);
        Assert.Equal(3.0, Module1.MaxReal(&result, &two, &three)->Value);
        Assert.Equal(2.0000000005, Module1.MinReal(&result, &near, &two)->Value);
        Assert.Equal(2.0, Module1.MinReal(&result, &three, &two)->Value);
        Assert.Equal(5, Module1.MaxInt(5, 3));
        Assert.Equal(3, Module1.MinInt(5, 3));
        Assert.Equal(4, Module1.AbsoluteInt(-4));
    }

    /// <summary>
    /// A value within tolerance of a whole number snaps to it, so 2.9999999995 gives 3. A half-way
    /// value is cut toward zero: 2.5 gives 2 and -2.5 gives -2. The int.MaxValue case checks the
    /// top of the range.
    /// </summary>
    [Theory]
    [InlineData(2.9999999995, 3)]
    [InlineData(-2.9999999995, -3)]
    [InlineData(2.5, 2)]
    [InlineData(-2.5, -2)]
    [InlineData(2147483647.0, int.MaxValue)]
    public void RoundToIntNudgesTowardWholeNumbers(double value, int expected)
    {
        MapReal r = R(value);
        Assert.Equal(expected, Module1.RoundToInt(&r));
    }

    [Fact]
    public void NegationSnapsNearZeroToPositiveZero()
    {
        // Values within 5e-10 of zero negate to zero. Assert.Equal treats -0.0 as equal to 0.0, so
        // the bit check on b is what proves the result is positive zero.
        MapReal a = R(5e-10), b = R(-5e-10), c = R(3.5), d = R(2147483647.0);
        Assert.Equal(0.0, Module1.NegateReal(&a)->Value);
        Assert.Equal(0L, System.BitConverter.DoubleToInt64Bits(Module1.NegateMapReal(&b)->Value));
        Assert.Equal(-3.5, Module1.NegateMapReal(&c)->Value);
        Assert.Equal(-2147483647.0, Module1.NegateReal(&d)->Value);
    }

    [Fact]
    public void ArithmeticAndAbsolutes()
    {
        MapReal three = R(3), zero = R(0), neg = R(-2.5), result;
        // SubtractFromScalar writes 10 - 3 = 7 into result.
        Assert.Equal(7.0, Module1.SubtractFromScalar(&result, 10, &three)->Value);
        // Dividing by a zero MapReal is expected to give positive infinity rather than throw.
        Assert.True(double.IsPositiveInfinity(Module1.DivideRealInto(&three, &result, &zero)->Value));
        Assert.Equal(2.5, Module1.Abs(&result, &neg)->Value);
        // AbsDouble is expected to keep the sign bit of -0.0, so its bits read as a negative long.
        Assert.True(System.BitConverter.DoubleToInt64Bits(Module1.AbsDouble(-0.0)) < 0);
        Assert.Equal(2.5, Module1.AbsoluteValue(-2.5));
        Assert.Equal(6.0, Module1.AddScalarToReal(&three, 3)->Value);
    }

    [Fact]
    public void IdAndHandleWords()
    {
        // Ids compare by their Word alone, so a and b are equal.
        AcDbObjectId a = new AcDbObjectId { Word = 42 }, b = new AcDbObjectId { Word = 42 }, c = new AcDbObjectId { Word = 7 };
        Assert.True(Module1.ObjectIdEquals(&a, &b));
        Assert.False(Module1.ObjectIdEquals(&a, &c));
        Assert.False(Module1.ObjectIdsDiffer(&a, &b));
        Assert.True(Module1.ObjectIdsDiffer(&a, &c));
        Assert.Equal(42, Module1.CopyObjectId(&c, &a)->Word);
        // ClearObjectId returns the pointer it cleared, which goes straight into IsNullObjectId.
        Assert.True(Module1.IsNullObjectId(Module1.ClearObjectId(&c)));
        Assert.Equal(0, Module1.ZeroObjectId(&a)->Word);
        AcDbStub stub;
        // The stub's address becomes the id's Word, and GetObjectIdValue gives that address back
        // as a pointer.
        Assert.Equal((long)&stub, Module1.SetObjectIdFromStub(&b, &stub)->Word);
        Assert.True(Module1.GetObjectIdValue(&b) == &stub);
        // A default handle is null. After 0x2A is set, the copy is non-null and its text is
        // upper-case hex.
        AcDbHandle h = default(AcDbHandle), h2;
        Assert.True(Module1.IsNullHandle(&h));
        Module1.SetHandleValue(&h, 0x2A);
        Assert.False(Module1.IsNullHandle(Module1.CopyHandle(&h2, &h)));
        Assert.True(Module1.IsNullHandle(Module1.ClearHandle(&h2)));
        NativeBuffers.HandleBuffer text;
        Assert.True(Module1.TryGetHandleString(&h, &text));
        Assert.Equal("2A", new string(text.Text));
    }

    [Fact]
    public void ContainsObjectIdSearchesFromStart()
    {
        // The last argument is the index the search starts from. Starting at 1 skips the 5 at
        // index 0.
        long* ids = stackalloc long[] { 5, 6, 7 };
        ObjectIdArray array = new ObjectIdArray { Data = ids, Count = 3 };
        AcDbObjectId five = new AcDbObjectId { Word = 5 }, nine = new AcDbObjectId { Word = 9 };
        Assert.True(Module1.ContainsObjectId(&array, &five, 0));
        Assert.False(Module1.ContainsObjectId(&array, &five, 1));
        Assert.False(Module1.ContainsObjectId(&array, &nine, 0));
    }

    [Fact]
    public void SwapsExchangeOnlyThePointedValues()
    {
        int a = 1, b = 2;
        Module1.SwapInts(&a, &b);
        Assert.Equal((2, 1), (a, b));
        // These pointers are made-up addresses that are only swapped and never dereferenced.
        DuctEndInfo* p = (DuctEndInfo*)1, q = (DuctEndInfo*)2;
        Module1.SwapDuctEndInfo(&p, &q);
        Assert.True(p == (DuctEndInfo*)2 && q == (DuctEndInfo*)1);
        ItemStruct* i1 = (ItemStruct*)3, i2 = (ItemStruct*)4;
        Module1.SwapItemStructs(&i1, &i2);
        Assert.True(i1 == (ItemStruct*)4);
    }

    [Fact]
    public void SlotAccessorsIndexTheFirstField()
    {
        AcGePoint3d* pts = stackalloc AcGePoint3d[2];
        pts[1].Y = 9;
        HostRecordSix six = new HostRecordSix { Data = pts };
        Assert.Equal(9, Module1.GetPoint3dAt(&six, 1)->Y);
        AcGePoint2d* pts2 = stackalloc AcGePoint2d[2];
        pts2[1].X = 4;
        HostRecordFive five = new HostRecordFive { Data = pts2 };
        Assert.Equal(4, Module1.GetPoint2dAt(&five, 1)->X);
        long* ids = stackalloc long[] { 5, 6 };
        // The address of the ids pointer variable is read as an ObjectIdArray, so its first field
        // is ids itself and slot 1 holds 6.
        Assert.Equal(6, Module1.GetObjectIdAtIndex((ObjectIdArray*)&ids, 1)->Word);
        MapReal* reals = stackalloc MapReal[] { R(1), R(8) };
        RealArray ra = new RealArray { Data = reals, Count = 2 };
        Assert.Equal(8, Module1.GetRealAt(&ra, 1)->Value);
        // 77 is a made-up address. GetLayerRecord is expected to return the Data field unchanged.
        NativeValueFour open = new NativeValueFour { Data = (void*)77 };
        Assert.True(Module1.GetLayerRecord(&open) == (AcDbLayerTableRecord*)77);
    }

    [Fact]
    public void AssignLbCopiesUnlessSelf()
    {
        // b owns a 16-byte buffer from @new, two longs, with Count 2.
        HostRecordThree a = new HostRecordThree(), b = new HostRecordThree { Data = Module1.@new(16), Count = 2 };
        ((long*)b.Data)[1] = 11;
        // Assigning b to itself returns b and leaves its count alone.
        Assert.True(Module1.AssignHostRecordThree(&b, &b) == &b);
        Assert.Equal(2, b.Count);
        Module1.AssignHostRecordThree(&a, &b);
        // Assigning to a copies the contents into a separate buffer, so slot 1 reads 11 while the
        // pointers differ. Both records are then cleared, which nulls their Data.
        Assert.Equal(11, ((long*)a.Data)[1]);
        Assert.True(a.Data != b.Data);
        Module1.ClearHostRecordThree(&a);
        Module1.ClearHostRecordThree(&b);
        Assert.True(a.Data == null && b.Data == null);
    }
}
