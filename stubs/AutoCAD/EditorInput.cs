// Stand-in of the CAD host's editor: messages go to standard output, and a selection takes every object of the drawing that passes the filter.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus
    {
        None,
        OK,
        Cancel,
        Error
    }

    public class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }
    }

    public class SelectionFilter
    {
        private readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] values) { this.values = values; }

        /// <summary>
        /// Every filter value must match; a start (DXF class name) value holds a comma-separated
        /// list of names.
        /// </summary>
        internal bool Passes(DBObject obj)
        {
            foreach (TypedValue value in values)
            {
                if (value.TypeCode == (int)DxfCode.Start &&
                    !Convert.ToString(value.Value).Split(',').Any(n => string.Equals(n.Trim(), obj.DxfName, StringComparison.OrdinalIgnoreCase)))
                    return false;
            }
            return true;
        }
    }

    public class SelectionSet
    {
        private readonly ObjectId[] ids;
        internal SelectionSet(ObjectId[] ids) { this.ids = ids; }
        public ObjectId[] GetObjectIds() { return (ObjectId[])ids.Clone(); }
    }

    public class PromptSelectionResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value) { Status = status; Value = value; }
        public PromptStatus Status { get; }
        public SelectionSet Value { get; }
    }

    public class PromptEntityOptions
    {
        internal readonly List<Type> AllowedClasses = new List<Type>();
        public PromptEntityOptions(string message) { Message = message; }
        public string Message { get; }
        public string RejectMessage { get; private set; }
        public void SetRejectMessage(string message) { RejectMessage = message; }
        public void AddAllowedClass(Type type, bool exactMatch) { AllowedClasses.Add(type); }
    }

    public class PromptEntityResult
    {
        internal PromptEntityResult(PromptStatus status, ObjectId id) { Status = status; ObjectId = id; }
        public PromptStatus Status { get; }
        public ObjectId ObjectId { get; }
    }

    public class Editor
    {
        private readonly Document document;
        internal Editor(Document document) { this.document = document; }

        public void WriteMessage(string message)
        {
            Console.Out.Write(message);
            Console.Out.Flush();
        }

        /// <summary>
        /// Selects all the drawing's entities that pass the filter. Like a pick that finds
        /// nothing, an empty result has the status Error and no selection set.
        /// </summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            WriteMessage(options.MessageForAdding);
            ObjectId[] ids = document.Database.Entities.Where(filter.Passes).Select(e => e.ObjectId).ToArray();
            WriteMessage(ids.Length + " found\n");
            if (ids.Length == 0)
                return new PromptSelectionResult(PromptStatus.Error, null);
            return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }

        /// <summary>
        /// Picks the first entity of an allowed class, or gives Error when there is none.
        /// </summary>
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            WriteMessage(options.Message);
            Entity picked = document.Database.Entities.FirstOrDefault(e => options.AllowedClasses.Any(t => t.IsInstanceOfType(e)));
            if (picked == null)
            {
                WriteMessage(options.RejectMessage);
                return new PromptEntityResult(PromptStatus.Error, default(ObjectId));
            }
            return new PromptEntityResult(PromptStatus.OK, picked.ObjectId);
        }
    }
}
