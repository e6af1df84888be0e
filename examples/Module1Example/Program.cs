// Calls one Module1 helper of each group with the values given on the command line and prints what they compute.
using System;
using System.Globalization;

internal static unsafe class Program
{
    static int Main(string[] args)
    {
        if (args.Length != 6)
        {
            Console.WriteLine("usage: Module1Example <real a> <real b> <id a> <id b> <snap flags> <capability>");
            return 1;
        }
        var inv = CultureInfo.InvariantCulture;
        MapReal a = new MapReal { Value = double.Parse(args[0], inv) }, b = new MapReal { Value = double.Parse(args[1], inv) }, r;
        long idA = long.Parse(args[2], inv), idB = long.Parse(args[3], inv);
        int snaps = int.Parse(args[4], inv), capability = int.Parse(args[5], inv);

        // Tolerant real maths.
        Module1.MaxReal(&r, &a, &b);
        Console.WriteLine($"reals: equal {Module1.IsRealEqual(&a, &b)}, less {Module1.IsRealLess(&a, &b)}, max {r.Value.ToString(inv)}, round(a) {Module1.RoundToInt(&a)}");
        Module1.NegateReal(&a);
        Console.WriteLine($"reals: negated a {a.Value.ToString(inv)}");

        // Object-id words.
        AcDbObjectId x = new AcDbObjectId { Word = idA }, y = new AcDbObjectId { Word = idB };
        Console.WriteLine($"ids: equal {Module1.ObjectIdEquals(&x, &y)}, a null {Module1.IsNullObjectId(&x)}");

        // Checked moves: the two ids shifted one slot right inside one three-slot buffer, then a move into too small a buffer.
        AcDbObjectId* buf = stackalloc AcDbObjectId[3];
        buf[0] = x; buf[1] = y; buf[2] = default(AcDbObjectId);
        Module1.MoveObjectIds(buf + 1, 2, buf, 2, true);
        Console.WriteLine($"copies: shifted {buf[0].Word} {buf[1].Word} {buf[2].Word}, 3 ids into 2 slots gives {Module1.CopyBytesChecked(buf, 16, buf, 24)}");

        // Swaps and slot accessors.
        int s1 = snaps, s2 = capability;
        Module1.SwapInts(&s1, &s2);
        Console.WriteLine($"swaps: {s1} {s2}, slot 1 of the buffer holds {Module1.GetObjectIdSlot((ObjectIdArray*)&buf, 1)->Word}");

        // The design interface: one design object with id a; erase the object with id b.
        DesignObj design = default(DesignObj);
        MapDesignObj obj = new MapDesignObj { Uid = new UniqueId { Value = idA }, Design = &design };
        MapDesignObj* objects = &obj;
        CadDesignInterface di = new CadDesignInterface { Objects = &objects, Count = 1 };
        UniqueId target = new UniqueId { Value = idB };
        Console.WriteLine($"design: snap flags {snaps} convert to {Module1.ConvertSnapFlags(&di, snaps)}, erase id {idB} gives {Module1.EraseDesignObject(&di, &target)}, erased {obj.Object.Erased}");

        // A custom-entity override and a file loader over stand-in objects.
        MapsWrapper* wrapper = Module1.Zeroed<MapsWrapper>();
        ((AcDbObject*)wrapper)->Open = 2;
        DiskFile file = default(DiskFile);
        Dimension dim = default(Dimension);
        Module1.LoadDimension(&dim, &file);
        Console.WriteLine($"entities: dxf in {Module1.ReadMapsWrapperDxf(wrapper, null)}, dimension loaded {dim.State}");
        Module1.delete(wrapper);

        // The licence-gated commands: without a licence they return without running.
        Module1.OpenRun();
        Module1.PolyFill();
        Module1.ESTFill();
        Console.WriteLine("licence: OpenRun, PolyFill and ESTFill returned");

        // Start-up checks.
        Console.WriteLine($"start-up: archive {Module1.IsArchive()}, capability {capability} basic {Module1.IsBasicCapability(null, capability)}");
        return 0;
    }
}
