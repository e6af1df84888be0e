// The design-interface hooks, items and their flags, filler and document data, snap flags, and the database switch.
using System;
using System.IO;
using Xunit;

/// <summary>
/// Exercises the design-interface lookups and edits, item lookup and copying, document data, filler
/// hooks, snap flag conversion, item queries, the map database switch and the append-if-absent
/// arrays, building each native struct on the stack and passing its address. Several calls read
/// shared statics on Module1 (AFill, DocVars, Containers), so each test sets the ones it needs and
/// Dispose clears them afterwards. The design-object tests check where the change counters and the
/// open, id and label depths end after each sequence of calls.
/// </summary>
public unsafe class DesignTests : IDisposable
{
    /// <summary>
    /// xUnit creates a new instance for each test and calls Dispose after it, so clearing the
    /// statics here stops one test's filler, document manager or container from reaching the next.
    /// </summary>
    public void Dispose()
    {
        Module1.AFill = null;
        Module1.DocVars = null;
        Module1.Containers.Clear();
    }

    [Fact]
    public void FindReplaceRemoveEraseKeepTheBracketsBalanced()
    {
        DesignObj design = default(DesignObj);
        MapDesignObj obj = new MapDesignObj { Uid = new UniqueId { Value = 5 }, Design = &design };
        MapDesignObj* objects = &obj;
        // A one-entry object table: Objects points to a pointer array holding obj, whose Uid is 5.
        CadDesignInterface di = new CadDesignInterface { Objects = &objects, Count = 1 };
        UniqueId five = new UniqueId { Value = 5 }, six = new UniqueId { Value = 6 };

        Assert.True(Module1.FindDesignObject(&di, &five) == &design);
        Assert.True(Module1.FindDesignObject(&di, &six) == null);
        // Two removes, one of them of the missing id 6, leave Changing at 1 rather than 2.
        Module1.RemoveDesignObject(&di, &five);
        Module1.RemoveDesignObject(&di, &six);
        Assert.Equal(1, di.Base.Changing);
        // Replace returns 1 whether or not the id exists, and the pair of calls raises Changed
        // only to 1.
        Assert.Equal(1, Module1.ReplaceDesignObject(&di, &five));
        Assert.Equal(1, Module1.ReplaceDesignObject(&di, &six));
        Assert.Equal(1, di.Base.Changed);
        // With the design marked Invalid, a further replace of 5 leaves Changed at 1.
        design.Invalid = 1;
        Module1.ReplaceDesignObject(&di, &five);
        Assert.Equal(1, di.Base.Changed);
        // Erase returns 1 only for an existing object that is not yet erased: 0 for the missing 6,
        // then 1 the first time for 5 with Erased set, then 0 the second time.
        Assert.Equal(0, Module1.EraseDesignObject(&di, &six));
        Assert.Equal(1, Module1.EraseDesignObject(&di, &five));
        Assert.Equal(1, obj.Object.Erased);
        Assert.Equal(0, Module1.EraseDesignObject(&di, &five));
        Assert.Equal(0, Module1.ClearObjectFlag(&di, &six));
        // Every open of the object and every id and label bracket must be closed again, so all
        // three end at 0.
        Assert.Equal((0, 0, 0), (di.IdDepth, di.LabelDepth, obj.Object.Open));
    }

    [Fact]
    public void FailedVerificationTouchesNothing()
    {
        DesignObj design = default(DesignObj);
        MapDesignObj obj = new MapDesignObj { Uid = new UniqueId { Value = 5 }, Design = &design };
        MapDesignObj* objects = &obj;
        // Setting Locked on the interface makes verification fail, so none of the calls below may
        // change the table.
        CadDesignInterface di = new CadDesignInterface { Objects = &objects, Count = 1, Locked = 1 };
        UniqueId five = new UniqueId { Value = 5 };
        Assert.True(Module1.FindDesignObject(&di, &five) == null);
        Module1.RemoveDesignObject(&di, &five);
        // Under the lock, replace still reports 1, yet neither change counter, Erased nor IdDepth
        // moves.
        Assert.Equal(1, Module1.ReplaceDesignObject(&di, &five));
        Assert.Equal(0, Module1.EraseDesignObject(&di, &five));
        Assert.Equal((0, 0, 0, 0), (di.Base.Changing, di.Base.Changed, obj.Object.Erased, di.IdDepth));
        Assert.Equal(0, Module1.ClearObjectFlag(&di, &five));
        // Updates ends at 1 and the object is closed again, even though ClearObjectFlag returned
        // 0.
        Assert.Equal((1, 0), (obj.Object.Updates, obj.Object.Open));
    }

    [Fact]
    public void ItemsAreFoundInTheJobOrCopiedFromTheDrawing()
    {
        ItemStruct item = new ItemStruct { Uid = new UniqueId { Value = 3 }, Type = 4 };
        ItemStruct* items = &item;
        FabricationJob job = new FabricationJob { Items = &items, Count = 1 };
        CadDesignInterface di = default(CadDesignInterface);
        UniqueId three = new UniqueId { Value = 3 }, none = default(UniqueId);
        // A registered container with the same uid, which FindItem falls back to while the
        // interface has no job.
        MapsContainer cont = new MapsContainer { Uid = three, Item = &item };
        Module1.Containers.Add((IntPtr)(&cont));

        Assert.True(Module1.FindItem(&di, &none) == null);
        // Without a job, the item comes back as a separate copy with the same Type. The container
        // is marked Filled and closed again, and the caller owns the copy and frees it with
        // delete.
        ItemStruct* copy = Module1.FindItem(&di, &three);
        Assert.True(copy != &item && copy->Type == 4);
        Assert.Equal((1, 0), (cont.Filled, cont.Object.Open));
        Module1.delete(copy);
        di.Base.Job = &job;
        // Once a job is attached, FindItem returns the job's own item rather than a copy.
        Assert.True(Module1.FindItem(&di, &three) == &item);
        Assert.True(Module1.GetJobOrCurrent(&di) == &job);

        ItemStruct added = default(ItemStruct);
        Assert.Equal(0, Module1.AddItem(&di, null));
        // The job's pointer array is taken from @new so that whatever array AddItem leaves in
        // job.Items can be freed with delete at the end.
        job.Items = (ItemStruct**)Module1.@new(8);
        job.Items[0] = &item;
        // Appending raises Count from 1 to 2 and puts the new item in the last slot.
        Assert.Equal(1, Module1.AddItem(&di, &added));
        Assert.True(job.Count == 2 && job.Items[1] == &added);
        Module1.delete(job.Items);
    }

    [Fact]
    public void DocumentDataGivesTheCurrentJobAndFlag()
    {
        CadDesignInterface di = default(CadDesignInterface);
        Assert.True(Module1.GetJobOrCurrent(&di) == null);
        // With DocVars unset, setting the flag does nothing and the status reads 0.
        Module1.SetDocVarsFlag(null, 1);
        Assert.Equal(0, Module1.GetDocVarsStatus(null));
        FabricationJob job = default(FabricationJob);
        DocData data = new DocData { Job = &job };
        AsdkDataManager manager = new AsdkDataManager { Status = 3 };
        Module1.DocVars = &manager;
        // There is no current document data yet, so there is no current job.
        Assert.True(Module1.GetCurrentPMJob() == null);
        // A manager Status of 3 reads back as 1.
        Assert.Equal(1, Module1.GetDocVarsStatus(null));
        manager.Current = &data;
        Assert.True(Module1.GetJobOrCurrent(&di) == &job);
        // The flag is written into the current document data.
        Module1.SetDocVarsFlag(null, 7);
        Assert.Equal(7, data.Flag);
    }

    [Fact]
    public void FillerHooksNeedAnActiveFiller()
    {
        UniqueIdArray ids = default(UniqueIdArray);
        // With no active filler, RemoveService does nothing and PromptForIds returns 0.
        Module1.RemoveService(null, 9);
        Assert.Equal(0, Module1.PromptForIds(null, &ids, null));
        Filler filler = default(Filler);
        Module1.AFill = &filler;
        Module1.RemoveService(null, 9);
        Assert.Equal(9, filler.Service);
        TextReader input = Console.In;
        try
        {
            // PromptForIds reads the ids from Console.In. The input is swapped for two ids and
            // restored in finally because the console reader is shared by the whole process.
            Console.SetIn(new StringReader("11 12\n"));
            Assert.Equal(2, Module1.PromptForIds(null, &ids, null));
        }
        finally { Console.SetIn(input); }
        Assert.Equal(12, Module1.GetIdAt(&ids, 1)->Value);
        Module1.ClearUniqueIdArray(&ids);
        // A filler counts as idle while its Active field is 0.
        Assert.Equal(1, Module1.IsFillerIdle((BaseFiller*)&filler));
        filler.Base.Active = 1;
        Assert.Equal(0, Module1.IsFillerIdle((BaseFiller*)&filler));
        Assert.True(Module1.GetFiller(null) == &filler);
    }

    [Fact]
    public void GetTypeOfItemNeedsFillerContainerAndItem()
    {
        ItemStruct item = new ItemStruct { Type = 6 };
        MapsContainer empty = default(MapsContainer), full = new MapsContainer { Item = &item };
        // Without AFill the type is 0, even for a container that holds an item.
        Assert.Equal(0, Module1.GetTypeOfItem(&full));
        Filler filler = default(Filler);
        Module1.AFill = &filler;
        Assert.Equal(0, Module1.GetTypeOfItem(null));
        Assert.Equal(0, Module1.GetTypeOfItem(&empty));
        Assert.Equal(6, Module1.GetTypeOfItem(&full));
    }

    /// <summary>
    /// Each row pairs a mask of input bits with the expected output: 65 (1|64) yields 9, and an
    /// input of only the bits 4, 8 and 128 yields 0.
    /// </summary>
    [Theory]
    [InlineData(0, 0)]
    [InlineData(1 | 64, 9)]
    [InlineData(2, 512)]
    [InlineData(16, 2)]
    [InlineData(4096, 32)]
    [InlineData(4 | 8 | 128, 0)]
    public void ConvertSnapFlagsMapsBits(int cam, int expected)
    {
        Assert.Equal(expected, Module1.ConvertSnapFlags(null, cam));
    }

    [Fact]
    public void ItemQueriesNormaliseFlagsAndSkipMissingItems()
    {
        ItemStruct item = new ItemStruct { First = 4, Second = 0, Third = -1, StartIndex = 2, EndIndex = 5, End1 = new ConnDef { Metal = 1 } };
        MapsContainer empty = default(MapsContainer), full = new MapsContainer { Item = &item };
        // Any nonzero flag, here 4 and -1, reads back as 1.
        Assert.Equal((1, 0, 1), (Module1.HasFirstItemFlag(&full), Module1.HasSecondItemFlag(&full), Module1.HasThirdItemFlag(&full)));
        Assert.Equal((0, 0, 0), (Module1.HasFirstItemFlag(&empty), Module1.HasSecondItemFlag(&empty), Module1.HasThirdItemFlag(&empty)));
        int s = -1, e = -1;
        // With no item the outputs are left as they were, so the -1 values survive.
        Module1.GetItemIndexRange(&empty, &s, &e);
        Assert.Equal((-1, -1), (s, e));
        Module1.GetItemIndexRange(&full, &s, &e);
        Assert.Equal((2, 5), (s, e));
        Assert.True(Module1.GetConnDefAtEnd(&empty, 1, 0) == null);
        // End 1 with a last argument of 1 returns the address of End1 inside the item itself.
        Assert.True(Module1.GetConnDefAtEnd(&full, 1, 1) == &item.End1);
        MapReal w = new MapReal { Value = 10 }, d = new MapReal { Value = 20 };
        // Setting the size on an empty container is ignored; on a full one the 10 and 20 are
        // written into NomWidth and NomDepth.
        Module1.SetItemNominalSize(&empty, 0, &w, &d);
        Module1.SetItemNominalSize(&full, 0, &w, &d);
        Assert.Equal((10.0, 20.0), (item.NomWidth.Value, item.NomDepth.Value));
        MapReal ow = new MapReal { Value = -1 }, od = new MapReal { Value = -1 };
        // A null container returns 0. A container's OffWidth is then copied out with a result of
        // 1.
        Assert.Equal(0, Module1.ReadCLineOffsets(null, &ow, &od));
        full.OffWidth.Value = 3;
        Assert.Equal(1, Module1.ReadCLineOffsets(&full, &ow, &od));
        Assert.Equal(3, ow.Value);
    }

    [Fact]
    public void IsItemStraightFallsBackToTheCouplerFlag()
    {
        ItemStruct item = new ItemStruct { Straight = 2 };
        MapsContainer empty = default(MapsContainer), full = new MapsContainer { Item = &item };
        // A nonzero Straight is returned as it is. When Straight is 0, a second argument of 1
        // makes the answer follow First: 0 while First is 0, and 1 once First is 3.
        Assert.Equal(2, Module1.IsItemStraight(&full, 0));
        item.Straight = 0;
        Assert.Equal(0, Module1.IsItemStraight(&full, 1));
        item.First = 3;
        Assert.Equal(0, Module1.IsItemStraight(&full, 0));
        Assert.Equal(1, Module1.IsItemStraight(&full, 1));
        Assert.Equal(0, Module1.IsItemStraight(&empty, 1));
    }

    [Fact]
    public void SetMapDatabaseSwitchesAndKeepsTheCustomFlag()
    {
        MapDatabase custom = default(MapDatabase);
        // Switching to a non-master database marks it Custom. Passing null switches back to the
        // master, which stays unmarked, and passing the master itself does the same.
        Module1.SetMapDatabase(&custom);
        Assert.True(Module1.Database() == &custom);
        Assert.Equal(1, custom.Custom);
        Module1.SetMapDatabase(null);
        Assert.True(Module1.Database() == Module1.MasterDatabase());
        Assert.Equal(0, Module1.MasterDatabase()->Custom);
        Module1.SetMapDatabase(Module1.MasterDatabase());
        Assert.True(Module1.Database() == Module1.MasterDatabase());
    }

    [Fact]
    public void AppendsOnlyWhenAbsent()
    {
        EntityArray ents = default(EntityArray);
        AcDbEntity e1, e2;
        // Returns 1 when the entity is appended and 0 when the same pointer is already present; e2
        // then lands at index 1.
        Assert.Equal(1, Module1.AppendEntityIfAbsent(&ents, &e1, 0));
        Assert.Equal(0, Module1.AppendEntityIfAbsent(&ents, &e1, 1));
        Assert.Equal(1, Module1.AppendEntityIfAbsent(&ents, &e2, 1));
        Assert.True(Module1.GetEntityAt(&ents, 1) == &e2);
        Module1.ClearEntities(&ents);
        LayoutInfoArray infos = default(LayoutInfoArray);
        DisplayableInformationByLayout info;
        Assert.Equal(1, Module1.AppendLayoutInfoIfAbsent(&infos, &info, 0));
        Assert.Equal(0, Module1.AppendLayoutInfoIfAbsent(&infos, &info, 1));
        Module1.delete(infos.Data);
    }
}
