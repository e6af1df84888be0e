/*
 * Places one Revit family instance so that its connectors match two imported connectors by
 * rotating and moving the element in ImportCmd.ActiveDocument. The constructor copies the target
 * origins and directions, then takes the instance's first and second Revit connectors. alignElbow
 * builds the target leg intersection and points the first connector along its target direction. It
 * then spins the instance about that direction to bring the second leg into place, swaps the legs
 * if their length order differs, and moves the instance onto the target intersection. alignOffset
 * orients the first connector by its out and width directions and translates it onto the first
 * target origin. Each step reads the connectors' current coordinate systems, so the call order
 * matters.
 */
using System;
using System.Collections.Generic;

using Autodesk.Revit.DB;

namespace RVTFabExchange.Import
{
   public class TransformInstance
   {
      FamilyInstance _instance;
      XYZ _origin0;
      XYZ _outDir0;
      XYZ _widthDir0;
      XYZ _heightDir0;
      XYZ _origin1;
      XYZ _outDir1;
      XYZ _widthDir1;
      XYZ _intersection;
      ImpItem _impItem;
      List<ImpConnector> _impConnectors;
      Connector _con0;
      Connector _con1;
      bool _swapped;

      /// <summary>
      /// impConnectors needs at least two entries; only indexes 0 and 1 are read, and connector 1
      /// contributes no height direction.
      /// </summary>
      public TransformInstance(FamilyInstance instance,
                               ImpItem impItem,
                               List<ImpConnector> impConnectors)
      {
         _instance = instance;
         _origin0 =  impConnectors[0].Origin;
         _outDir0 = impConnectors[0].OutVec;
         _widthDir0 = impConnectors[0].WidthVec;
         _heightDir0 = impConnectors[0].HeightVec;

         _origin1 =  impConnectors[1].Origin;
         _outDir1 = impConnectors[1].OutVec;
         _widthDir1 = impConnectors[1].WidthVec;

         _impItem = impItem;
         _impConnectors = impConnectors;

         ConnectorSetIterator csiter = _instance.MEPModel.ConnectorManager.Connectors.ForwardIterator();
         int i = 0;
         // The first connector seen becomes _con0 and each later one overwrites _con1, so with
         // three or more connectors _con1 is the last one; with a single connector _con1 stays
         // null.
         while (csiter.MoveNext())
         {
            ++i;

            Connector con = (Connector)csiter.Current;
            if (null == _con0)
               _con0 = con;
            else
               _con1 = con;
         }
         _swapped = false;
      }

      /// <summary>
      /// Rotates the whole instance by angle (radians) about an unbound line through origin along
      /// axis; a zero angle is skipped and the element is left untouched.
      /// </summary>
      void rotate(double angle, XYZ origin, XYZ axis)
      {
         if (!Geom.IsZero(angle))
         {
            Line axisLine
              = Line.CreateUnbound(origin, axis);

            Autodesk.Revit.DB.ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument, _instance.Id,
                                                   axisLine, angle);
         }
      }

      void alignFirstElbowConnector()
      {
         XYZ connDir = _con0.CoordinateSystem.BasisZ;
         XYZ aboutDir = _heightDir0;
         if (connDir.IsParallel(aboutDir))
            aboutDir = _widthDir0;

         double angle = Geom.AngleFromTo(connDir, _outDir0, aboutDir);
         double oppositeAngle = Geom.AngleFromTo(connDir, _outDir0, -aboutDir);
         if (! Geom.IsZero(angle))
         {
            if (oppositeAngle < angle)
               angle = -oppositeAngle;
            rotate(angle, _con0.Origin, aboutDir);
         }

         aboutDir = _widthDir0;
         angle = Geom.AngleFromTo(_con0.CoordinateSystem.BasisZ, _outDir0, aboutDir);
         if (!Geom.IsZero(angle))
            rotate(angle, _con0.Origin, aboutDir);

         aboutDir = _outDir0;
         XYZ connYDir = _con0.CoordinateSystem.BasisX;
         angle = Geom.AngleFromTo(connYDir, _widthDir0, aboutDir);
         oppositeAngle = Geom.AngleFromTo(_widthDir0, connYDir, aboutDir);
         if (!Geom.IsZero(angle))
         {
            if (oppositeAngle < angle)
               angle = -oppositeAngle;
            rotate(angle, _con0.Origin, aboutDir);
         }
      }

      void alignSecondConnector()
      {
         double angle = Geom.AngleFromTo(_con1.CoordinateSystem.BasisZ, _outDir1, _outDir0);
         if (!Geom.IsZero(angle))
            rotate(angle, _con0.Origin, _outDir0);

         angle = Geom.AngleFromTo(_outDir0, _con0.CoordinateSystem.BasisZ, _outDir1);

         if (! checkOrientation())
         {
            rotate(Math.PI, _con0.Origin, _con0.CoordinateSystem.BasisZ);
            checkOrientation();
         }

      }

      bool checkOrientation()
      {
         XYZ v0 = _outDir0.CrossProduct(_outDir1);
         XYZ v1 = _con0.CoordinateSystem.BasisZ.CrossProduct(_con1.CoordinateSystem.BasisZ);
         if (! v0.IsCodirectionalTo(v1))
         {
            return false;
         }
         double angle1 = Geom.AngleFromTo(_outDir0, _outDir1, v0);
         double angle2 = Geom.AngleFromTo(_con0.CoordinateSystem.BasisZ, _con1.CoordinateSystem.BasisZ, v0);
         return Geom.IsEqual(angle1, angle2);
      }

      /// <summary>
      /// Stores where the two target connector lines meet; this is the point alignElbowLocation
      /// moves the instance onto. The success flag from GetLineIntersection is ignored.
      /// </summary>
      void setIntersection()
      {
         Geom.GetLineIntersection(_origin0, _outDir0, _origin1, _outDir1, out _intersection);
      }

      /// <summary>
      /// Intersection of the instance's own two connector axes, taken from their current positions.
      /// </summary>
      bool getInstanceIntersection(out XYZ intersection)
      {
         return Geom.GetLineIntersection(_con0.Origin, _con0.CoordinateSystem.BasisZ, _con1.Origin, _con1.CoordinateSystem.BasisZ, out intersection);                                     
      }      

      /// <summary>
      /// Translates by the gap between the two intersections, e.g. a target at (10,0,0) and an
      /// instance at (7,1,0) give a move of (3,-1,0).
      /// </summary>
      bool alignElbowLocation()
      {
         XYZ instanceIntersection;
         getInstanceIntersection(out instanceIntersection);
         XYZ moveVector = _intersection - instanceIntersection;
         if (!moveVector.IsZeroLength())
            ElementTransformUtils.MoveElement(ImportCmd.ActiveDocument, _instance.Id, moveVector);
         return true;
      }

      /// <summary>
      /// The intersection is read before either rotation, so the second rotation pivots about where
      /// the legs met originally. The first rotation is a half turn about the first connector's
      /// axis, and the second turns the instance in the target plane by the angle from outDir0 to
      /// outDir1.
      /// </summary>
      void swapElbowLegs()
      {
         XYZ interSection;
         getInstanceIntersection(out interSection);
         Line axisLine = Line.CreateUnbound(_con0.Origin, _con0.CoordinateSystem.BasisZ);
         Autodesk.Revit.DB.ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument, _instance.Id, axisLine, Math.PI);

         XYZ rotationVector = _outDir0.CrossProduct(_outDir1);
         axisLine = Line.CreateUnbound(interSection, rotationVector);
         double angle = Geom.AngleFromTo(_outDir0, _outDir1, rotationVector);
         ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument, _instance.Id, axisLine, angle);
         _swapped = true;
      }

      /// <summary>
      /// Keeps the longer leg on the same side in both models, e.g. Revit legs 3 and 2 with
      /// imported legs 1 and 4 trigger a swap. Equal Revit legs cannot be distinguished, so a
      /// report entry is added, conditioned on the imported legs also being equal. The method
      /// always returns true.
      /// </summary>
      bool checkElbowLegs()
      {
         double impLength0 = (_origin0 - _intersection).GetLength();
         double impLength1 = (_origin1 - _intersection).GetLength();

         XYZ curveIntersection;
         getInstanceIntersection(out curveIntersection);
         double curveLength0 = (_con0.Origin - curveIntersection).GetLength();
         double curveLength1 = (_con1.Origin - curveIntersection).GetLength();
         if (Geom.IsEqual(curveLength0, curveLength1))
         {
            ImportCmd.Reports.Add(Geom.IsEqual(impLength0, impLength1), _impItem, "Revit elbow legs length are equal, import once not.");
            return true;
         }
         if (Geom.IsGreaterOrEqual(curveLength0, curveLength1))
         {
            if (!Geom.IsGreaterOrEqual(impLength0, impLength1))
               swapElbowLegs();
            return true;
         }
         if (Geom.IsGreaterOrEqual(impLength0, impLength1))
            swapElbowLegs();
         return true;
      }

      /// <summary>
      /// The steps must run in this order: the intersection is needed for leg checking and final
      /// placement, and each rotation relies on the previous one. Any exception returns false, but
      /// transforms already applied are not undone.
      /// </summary>
      public bool alignElbow()
      {
         bool retVal = false;
         try
         {
            setIntersection();
            AlignFirstElbowEnd();
            AlignSecondElbowEnd();
            checkElbowLegs();
            alignElbowLocation();
            retVal = true;
         }
         catch (Exception)
         {
         }
         return retVal;
      }

      /// <summary>
      /// Removes the part of flattenVector along removeVector, leaving its component perpendicular
      /// to it, e.g. (1,1,0) with (1,0,0) gives (0,1,0).
      /// </summary>
      private XYZ IsolateFrom(XYZ flattenVector, XYZ removeVector)
      {
         flattenVector.Normalize();
         removeVector.Normalize();
         double component = 0;
         component = flattenVector.DotProduct(removeVector);
         return flattenVector - (removeVector * component);
      }

      bool AlignFirstElbowEnd()
      {
         XYZ zdir = _con0.CoordinateSystem.BasisZ;
         XYZ zdir1 = _con1.CoordinateSystem.BasisZ;
         XYZ cpdir = null;
         double angle;
         // When the directions are parallel but not equal, they point opposite ways and their
         // cross product is zero. The normal of the plane spanned by both instance connectors is
         // used instead, which gives a half turn within that plane.
         if (!_outDir0.IsAlmostEqualTo(zdir))
         {
            if (_outDir0.IsParallel(zdir))
               cpdir = zdir.CrossProduct(zdir1);
            else
               cpdir = _outDir0.CrossProduct(zdir);
            angle = Geom.AngleFromTo(zdir, _outDir0, cpdir);
            if(!Geom.IsZero(angle))
               rotate(angle, _con0.Origin, cpdir);
         }
         return true;
      }

      /// <summary>
      /// Both the second connector's axis and the target second direction are projected onto the
      /// plane normal to outDir0 and compared about it. The rotation axis runs along outDir0
      /// through the first connector, so the first connector's alignment is kept.
      /// </summary>
      void AlignSecondElbowEnd()
      {
         XYZ zdir = _con1.CoordinateSystem.BasisZ;
         XYZ outdir0 = _outDir0;

         XYZ isozdir = IsolateFrom(zdir, outdir0);
         isozdir.Normalize();

         XYZ outdir1 = _outDir1;
         XYZ isooutdir1 = IsolateFrom(outdir1, outdir0);
         isooutdir1.Normalize();

         double angle = Geom.AngleFromTo(isozdir, isooutdir1, outdir0);
         if (!Geom.IsZero(angle))
         {
            rotate(angle, _con0.Origin, outdir0);
         }
      }

      void ReportFinalAngle()
      {
         XYZ zdir = _con1.CoordinateSystem.BasisZ;
         XYZ cpdir = _outDir1.CrossProduct(zdir);

         double finalAngle = Geom.AngleFromTo(zdir, _outDir1, cpdir);

         Autodesk.Revit.UI.TaskDialog.Show("Final Connection Angle",
                                           "Angle: " + (finalAngle * (180 / Math.PI)).ToString(),
                                           Autodesk.Revit.UI.TaskDialogCommonButtons.Ok);
      }


      /// <summary>
      /// First turns the connector axis onto outDir0 about the height direction, or about the width
      /// direction when the axis is parallel to the height direction. Then it spins about outDir0
      /// so the connector's BasisX matches widthDir0.
      /// </summary>
      void alignFirstOffsetConnector()
      {
         XYZ connDir = _con0.CoordinateSystem.BasisZ;
         XYZ aboutDir = _outDir0.CrossProduct(_widthDir0);
         if (connDir.IsParallel(aboutDir))
            aboutDir = _widthDir0;

         double angle = Geom.AngleFromTo(connDir, _outDir0, aboutDir);
         if (!Geom.IsZero(angle))
            rotate(angle, _con0.Origin, aboutDir);

         aboutDir = _outDir0;
         angle = Geom.AngleFromTo(_con0.CoordinateSystem.BasisX, _widthDir0, aboutDir);
         if (!Geom.IsZero(angle))
            rotate(angle, _con0.Origin, aboutDir);
      }

      bool alignOffsetLocation()
      {
         XYZ location = _origin0 - _con0.Origin;

         if (!location.IsZeroLength())
            ElementTransformUtils.MoveElement(ImportCmd.ActiveDocument, _instance.Id, location);
         return true;
      }

      /// <summary>
      /// Flip swaps the stored width and height directions in place, so a second call swaps them
      /// back. Rotation runs before the move because rotating about the connector origin leaves
      /// that origin where it is.
      /// </summary>
      public bool alignOffset()
      {
         if (_impItem.Flip)
         {
            XYZ temp = _widthDir0;
            _widthDir0 = _heightDir0;
            _heightDir0 = temp;
         }
         alignFirstOffsetConnector();
         alignOffsetLocation();
         return true;
      }
   }
}
