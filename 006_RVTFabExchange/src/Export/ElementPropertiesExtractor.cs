/*
 * Writes an element's double-valued parameters as real properties under a bXML "Dimensions" node,
 * converting each from Revit internal units according to its parameter type. Write passes the
 * instance parameters, then the type parameters when the element has an ElementType.
 * WritePropertySet filters them through RevitUtils.IsWantedParameter and scales each value with
 * GetConversionFactor.
 */
using System;

using Autodesk.Revit.UI;
using Autodesk.Revit.DB;

namespace RVTFabExchange.Export
{
    class ElementPropertiesExtractor
    {
        private ExternalCommandData commandData;
        private bXMLManaged.bXMLWrapper bXMLWriter;
        /// <summary>
        /// Used only for Number parameters: 25.4 when metric and 1.0 otherwise.
        /// </summary>
        private readonly double altConversionFactor;
        private readonly double conversionFactor;

        public ElementPropertiesExtractor(
            ExternalCommandData cmdData,
            bXMLManaged.bXMLWrapper writer,
            bool UseMetric)
        {
            commandData = cmdData;
            bXMLWriter = writer;
            conversionFactor = 1.0;

            if (UseMetric)
            {
                altConversionFactor = 25.4;
                conversionFactor = 25.4 * Constants.FeetToInches;
            }
            else
            {
                altConversionFactor = 1.0;
                conversionFactor = Constants.FeetToInches;
            }
        }

        /// <summary>
        /// Only StorageType.Double values are written. Wanted parameters holding integers, strings
        /// or ids are skipped. Each written property gets its name, the type "real" and the
        /// converted value.
        /// </summary>
        private void WritePropertySet(ParameterSet parameters, IntPtr slx_root)
        {
            foreach (Parameter parameter in parameters)
            {
                Definition definition = parameter.Definition;

                if (RevitUtils.IsWantedParameter(definition))
                {
                    StorageType storageType = parameter.StorageType;
                    if (storageType == StorageType.Double)
                    {
                        double fValue = (parameter.AsDouble() * GetConversionFactor(definition.ParameterType));
                        string mname = parameter.Definition.Name;

                        IntPtr slx_property = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_PROPERTY);

                        bXMLWriter.SetTextAttribute(slx_property, (int)XmlTags.SLX_NAME, mname);
                        bXMLWriter.SetTextAttribute(slx_property, (int)XmlTags.SLX_TYPE, "real");
                        bXMLWriter.SetReal(slx_property, fValue);
                    }
                }
            }
        }

        /// <summary>
        /// Instance parameters and type parameters both go into the same "Dimensions" properties node.
        /// Always returns true.
        /// </summary>
        public bool Write(Element element, IntPtr slx_root)
        {
            ParameterSet instanceParameters = element.Parameters;
            IntPtr slx_properties = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_PROPERTIES);
            bXMLWriter.SetTextAttribute(slx_properties, (int)XmlTags.SLX_GROUP, "Dimensions");

            if (!instanceParameters.IsEmpty)
            {
                WritePropertySet(instanceParameters, slx_properties);
            }

            ParameterSet typeParameters = null;

            // The type comes from ExportCmd.ActiveDocument. Elements without an ElementType
            // contribute only instance parameters.
            ElementId typeId = element.GetTypeId();
            Element type = ExportCmd.ActiveDocument.GetElement(typeId);
            if (type != null && type is ElementType)
            {
                typeParameters = type.Parameters;
            }

            if (typeParameters != null && !typeParameters.IsEmpty)
            {
                WritePropertySet(typeParameters, slx_properties);
            }

            return true;
        }

        /// <summary>
        /// Examples: a Length of 0.5 ft becomes 6 in; an Area of 2 ft² is scaled by the squared
        /// factor, giving 288 in²; an Angle of π/2 radians becomes 90 degrees. Types not listed use
        /// the plain length factor.
        /// </summary>
        private double GetConversionFactor(ParameterType type)
        {
            double factor = conversionFactor;

            switch (type)
            {
                case ParameterType.Number:
                    factor = altConversionFactor;
                    break;
                case ParameterType.Angle:
                    factor = 180.0 / Math.PI;
                    break;
                case ParameterType.Area:
                case ParameterType.HVACCrossSection:
                    factor = Math.Pow(conversionFactor, 2);
                    break;
                case ParameterType.Length:
                case ParameterType.HVACDuctSize:
                case ParameterType.PipeSize:
                    factor = conversionFactor;
                    break;
                case ParameterType.Volume:
                case ParameterType.PipingVolume:
                    factor = Math.Pow(conversionFactor, 3);
                    break;
            }

            return factor;
        }
    }
}
