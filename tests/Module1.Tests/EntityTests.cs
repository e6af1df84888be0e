// Custom-entity overrides, file loaders, destroy and release wrappers, the licence-gated commands, start-up checks and event dispatch.
using System;
using System.IO;
using Xunit;

/// <summary>
/// Drives the custom-entity filing and editing overrides, the file loaders, the release and destroy
/// wrappers, the heap helpers, the licence-gated commands, the start-up checks and event dispatch,
/// mostly by setting fields in stack or heap structs and reading back the state each call leaves.
/// The Open field of the AcDbObject header stands for how an object is open: the filing tests set
/// it to 0, 1 or 2 and expect each call to succeed or to throw InvalidOperationException. Module1
/// statics such as AFill and Service are set inside try blocks and reset in finally, since nothing
/// else clears them between tests.
/// </summary>
public unsafe class EntityTests
{
    [Fact]
    public void FilingInNeedsWriteAndFilingOutNeedsRead()
    {
        // Zeroed gives a zero-filled block that is viewed through several object types, all
        // reading the same Open field; it is freed with delete at the end.
        MapsContainer* cont = Module1.Zeroed<MapsContainer>();
        AcDbObject* o = (AcDbObject*)cont;
        // With Open at 0, even the DXF writer throws.
        Assert.Throws<InvalidOperationException>(() => Module1.WriteMapsWrapperDxf((MapsWrapper*)o, null));
        // Open 1 lets the writers succeed, while every reader and the grip move still throw.
        o->Open = 1;
        Assert.Equal(Acad.ErrorStatus.eOk, Module1.WriteMapsWrapperDxf((MapsWrapper*)o, null));
        Assert.Equal(Acad.ErrorStatus.eOk, Module1.WriteMapsDbArchive((MapsDbArchive*)o, null));
        AcDbEntity* copy;
        // The transform update returns eNotApplicable instead of producing a copy.
        Assert.Equal(Acad.ErrorStatus.eNotApplicable, Module1.UpdateMapsContainerXform(cont, null, &copy));
        Assert.Throws<InvalidOperationException>(() => Module1.ReadMapsContainerDxf(cont, null));
        Assert.Throws<InvalidOperationException>(() => Module1.ReadMapsDbArchive((MapsDbArchive*)o, null));
        Assert.Throws<InvalidOperationException>(() => Module1.MoveMslMapGrips((MSLMapWrapper*)o, null, null));
        Assert.Throws<InvalidOperationException>(() => Module1.ReadMapDesignObjDwg((MapDesignObj*)o, null));
        // Open 2 lets the readers and the grip move succeed.
        o->Open = 2;
        Assert.Equal(Acad.ErrorStatus.eOk, Module1.ReadMapsContainerDxf(cont, null));
        Assert.Equal(Acad.ErrorStatus.eOk, Module1.ReadMslMapDwg((MSLMapWrapper*)o, null));
        Assert.Equal(Acad.ErrorStatus.eOk, Module1.ReadMapDesignObjDwg((MapDesignObj*)o, null));
        Assert.Equal(Acad.ErrorStatus.eOk, Module1.MoveMslMapGrips((MSLMapWrapper*)o, null, null));
        Module1.delete(cont);
    }

    [Fact]
    public void DesignObjectEditsNeedADesignObject()
    {
        MapDesignObj empty = default(MapDesignObj);
        LineNode node;
        PointSet pts = new PointSet { Count = 3 };
        // Without a design object, inserts return 0, point adds are ignored and both face queries
        // return 0.
        Assert.Equal(0, Module1.InsertLineNode(&empty, &node, 0));
        Module1.AddPointsToDesignObj(&empty, &pts);
        Assert.Equal(0, Module1.GetFaceLineIndexes(&empty, null, null, null));
        Assert.Equal(0, Module1.GetFaceNodeIndexes(&empty, null, null, null));
        DesignObj design = default(DesignObj);
        MapDesignObj obj = new MapDesignObj { Design = &design };
        // A lambda cannot take the address of a captured local, so the pointers are copied into
        // locals first for the Throws call.
        MapDesignObj* p = &obj;
        LineNode* n = &node;
        // A null node returns 0, while a real node on an object with Open 0 throws.
        Assert.Equal(0, Module1.InsertLineNode(p, null, 0));
        Assert.Throws<InvalidOperationException>(() => Module1.InsertLineNode(p, n, 0));
        obj.Object.Open = 2;
        // With Open 2 the insert succeeds and counts one update.
        Assert.Equal(1, Module1.InsertLineNode(&obj, &node, 0));
        Assert.Equal(1, obj.Object.Updates);
        Module1.AddPointsToDesignObj(&obj, &pts);
        Assert.Equal(3, design.Points);
        Module1.InsertLineNode(&obj, &node, 0);
        // After two inserts the line index query gives 1 and the node index query gives 2.
        Assert.Equal((1, 2), (Module1.GetFaceLineIndexes(&obj, null, null, null), Module1.GetFaceNodeIndexes(&obj, null, null, null)));
    }

    [Fact]
    public void LoadersBeginTheReadFirst()
    {
        DiskFile file = default(DiskFile);
        AliasTexts texts = default(AliasTexts);
        // Each loader leaves State at 1, and DrawVictaulicLug returns 0 and leaves State at 7.
        Module1.LoadAliasTexts(&texts, &file);
        Assert.Equal(1, texts.State);
        ItemNum num = default(ItemNum);
        Module1.LoadItemNum(&num, &file);
        DuctSets sets = default(DuctSets);
        Module1.LoadDuctSets(&sets, &file);
        Assert.Equal((1, 1), (num.State, sets.State));
        VictaulicLug lug = default(VictaulicLug);
        Assert.Equal(0, Module1.DrawVictaulicLug(&lug, null, null));
        Assert.Equal(7, lug.State);
        Assert.Equal(-1987766893, Module1.GetAliasTextsTag(&texts));
    }

    [Fact]
    public void ReleasesRunOnlyWhenTheLeadingWordIsSet()
    {
        ReleaseBlockD none = default(ReleaseBlockD), owned = new ReleaseBlockD { Data = Module1.@new(8) };
        // An empty block is skipped, while an owned block has its Data freed and set to null.
        Module1.ReleaseCdBlock(&none);
        Module1.ReleaseCdBlock(&owned);
        Assert.True(owned.Data == null);
        ArchiveHandle handle = new ArchiveHandle { Data = Module1.@new(8) };
        Module1.ReleaseArchiveHandle(&handle);
        // The second release finds Data already null and does nothing.
        Module1.ReleaseArchiveHandle(&handle);
        Assert.True(handle.Data == null);
        NativeListOne list = new NativeListOne { Data = Module1.@new(8), Count = 1 };
        Module1.ClearNativeListOne(&list);
        Assert.Equal(0, list.Count);

        AcDbObject layer = new AcDbObject { Open = 2 };
        NativeValueFour closed = default(NativeValueFour), open = new NativeValueFour { Data = &layer };
        // A null layer pointer is skipped, and an open layer record is closed, Open going from 2
        // to 0.
        Module1.ReleaseLayerRecord(&closed);
        Module1.ReleaseLayerRecord(&open);
        Assert.Equal(0, layer.Open);
        layer.Open = 1;
        NativeValueThirteen held = new NativeValueThirteen { Data = &layer };
        // The same close applies when the layer is open at 1.
        Module1.ReleaseNativeValueThirteen(&held);
        Assert.Equal(0, layer.Open);

        _bstr_t bstr = new _bstr_t { Data = Module1.@new(8) };
        Module1.ReleaseBstr(&bstr);
        Assert.True(bstr.Data == null);
        // Releasing an already empty _bstr_t again does nothing.
        Module1.ReleaseBstr(&bstr);
        DesignFittingInserter inserter = default(DesignFittingInserter);
        // Returns 1 only when there was Data to free.
        Assert.Equal(0, Module1.ReleaseFittingInserter(&inserter));
        inserter.Data = Module1.@new(8);
        Assert.Equal(1, Module1.ReleaseFittingInserter(&inserter));
        GFNParams gfn = default(GFNParams);
        Assert.Equal(0, Module1.IsGfnParamsSet(&gfn));
        // The pointer 1 is only a nonzero marker: any non-null Data counts as set.
        gfn.Data = (void*)1;
        Assert.Equal(1, Module1.IsGfnParamsSet(&gfn));
    }

    [Fact]
    public void HeapAndObjectLifetimes()
    {
        // Both free helpers accept null.
        Module1.FreeHeap(null);
        Module1.FreeHeapBlock(null);
        Module1.FreeHeap(Module1.AllocHeap(16));
        Module1.FreeHeapBlock(Module1.AllocHeap(16));
        Storable* info = Module1.CreateItemTextInfo();
        // A new item text info carries code 520101 and no Data.
        Assert.Equal(520101, Module1.GetItemTextCode((ItemTextInfo*)info));
        Assert.True(((ItemTextInfo*)info)->Data == null);
        Module1.ReleaseBuffer(info);
        Face3D* face = (Face3D*)Module1.@new(112);
        face->Data = Module1.@new(8);
        // Flag 0 frees the face's Data but keeps the face and returns it. Flag 1 then releases the
        // face itself, so face is not used after that call.
        Assert.True(Module1.ReleaseFace3D(face, 0) == face);
        Assert.True(face->Data == null);
        Module1.ReleaseFace3D(face, 1);

        // With no filler the deconstructor changes nothing the test can see. With an active
        // filler, its Data is freed and set to null.
        Module1.ArxDbArchiveDeconstructor();
        Filler filler = new Filler { Base = new BaseFiller { Data = Module1.@new(8), Active = 1 } };
        Module1.AFill = &filler;
        try { Module1.ArxDbArchiveDeconstructor(); }
        finally { Module1.AFill = null; }
        Assert.True(filler.Base.Data == null);
    }

    [Fact]
    public void LicenceGatedCommandsAreRefused()
    {
        TextWriter output = Console.Out;
        var captured = new StringWriter();
        Console.SetOut(captured);
        try
        {
            Module1.OpenRun();
            Module1.PolyFill();
            Module1.ESTFill();
        }
        finally { Console.SetOut(output); }
        Assert.Equal("", captured.ToString());
    }

    [Fact]
    public void StartUpArchiveAndCapabilityChecks()
    {
        // With no service set, IsArchive gives 1; a service with Archive 0 gives 0.
        Assert.Equal(1, Module1.IsArchive());
        CadductService service = new CadductService { Archive = 0 };
        Module1.Service = &service;
        try { Assert.Equal(0, Module1.IsArchive()); }
        finally { Module1.Service = null; }
        // Capabilities 1 and 2 count as basic, while 0 and 3 do not.
        Assert.Equal((0, 1, 1, 0), (Module1.IsBasicCapability(null, 0), Module1.IsBasicCapability(null, 1), Module1.IsBasicCapability(null, 2), Module1.IsBasicCapability(null, 3)));
    }

    [Fact]
    public void EventsAreDispatchedByTheirIds()
    {
        FillStartDlg dialog = default(FillStartDlg);
        CommandEvt other = new CommandEvt { Id = 5 }, start = new CommandEvt { Id = 768 }, close = new CommandEvt { Id = 769 };
        // An id other than 768 or 769 returns 0 and leaves State at 0; 768 sets State to 1 and 769
        // sets it to 2.
        Assert.Equal(0, Module1.HandleFillStartCommand(&dialog, &other));
        Assert.Equal(0, dialog.State);
        Module1.HandleFillStartCommand(&dialog, &start);
        Assert.Equal(1, dialog.State);
        Module1.HandleFillStartCommand(&dialog, &close);
        Assert.Equal(2, dialog.State);
        int value = 4;
        // Event 1075 gives -1 and event 1076 gives 0.
        Assert.Equal(-1, Module1.HandleNewFillEvent(null, 1075, &value));
        Assert.Equal(0, Module1.HandleNewFillEvent(null, 1076, &value));
        // Without a filler the update is refused with -1. With one, it returns 0 and copies the
        // pointed-to 4 into filler.Value.
        Assert.Equal(-1, Module1.DispatchNewFillUpdate(null, 1076, null));
        Filler filler = default(Filler);
        Module1.AFill = &filler;
        try { Assert.Equal(0, Module1.DispatchNewFillUpdate(null, 1076, &value)); }
        finally { Module1.AFill = null; }
        Assert.Equal(4, filler.Value);
    }

    [Fact]
    public void UpdateUserInterfaceRebuildsMenusOnlyWhenAsked()
    {
        // An argument of 1 rebuilds both menus and toolbars, while 0 rebuilds only the toolbars,
        // so Menus stays at 1 while Toolbars reaches 2.
        Module1.UpdateUserInterface(1);
        Assert.Equal((1, 1), (Module1.Menus, Module1.Toolbars));
        Module1.UpdateUserInterface(0);
        Assert.Equal((1, 2), (Module1.Menus, Module1.Toolbars));
        // Closing the editor sets Menus back to 0.
        Module1.OnEditorClosed(null);
        Assert.Equal(0, Module1.Menus);
        ControlToolBar bar = default(ControlToolBar);
        // A null second argument makes toolbar creation return 0.
        Assert.Equal(0, Module1.CreateControlToolBarChecked(&bar, null));
    }
}
