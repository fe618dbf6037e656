/*
 * Snapshots a Solid Edge dimension into plain fields so callers can read them without more COM
 * calls. A constructor copies the names, type, driving and PMI flags, error status and a
 * unit-converted value through GetBaseValues. It can also copy the text the dimension shows
 * through GetDisplayValue, which reads text slots from the dimension's display data and then
 * releases the COM objects it fetched. The numeric value is formatted again on each read of
 * DimValueString, using the static ValueDecimals and ShowTrailingZeros, so changing those settings
 * affects every instance at once. Failures inside the guarded read steps are caught and recorded
 * in the error fields or the validity flag instead of being thrown.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>
    /// Kapselt alle relevanten grundlegenden (nicht-grafischen) Werte und
    /// Parameter einer Dimension (DimensionProxy) incl. eines formatierten Textwertes
    /// </summary>
    public class SEDimInfo
    {
        /// <summary>
        /// Shared by all instances and read on every DimValueString access, so a change also
        /// applies to objects that already exist. It must be zero or more, because FormatValue
        /// inserts this many placeholder characters.
        /// </summary>
        private static int _ValueDecimals = 2;
        /// <summary>
        /// Number of decimal places for dimension values (static property for all SolidEdgeHandlerDimInfo instances)
        /// </summary>
        public static int ValueDecimals
        { get { return _ValueDecimals; } set { _ValueDecimals = value; } }
        /// <summary>
        /// Show trailing zeros (e.g. '1.20') or not (e.g. '1.2')? - static property for all SolidEdgeHandlerDimInfo instances
        /// </summary>
        public static bool ShowTrailingZeros { get; set; }
        private string _Name;
        private string _DisplayName;
        private string _SystemName;
        private string _VarTableName;
        private double _Value;
        /// <summary>
        /// Starts as an empty string, so DimValueDisplayed returns "" rather than null when no
        /// display text was requested or the dimension was null.
        /// </summary>
        private string _ValueDisplayed = "";
        private bool _ValidDisplayedValue;
        private DimTypeConstants _DimType;
        private bool _IsDimAngular;
        private bool _IsDriving;
        private bool _IsPMI;
        /// <summary>
        /// True for an under-driven, over-driven or critical status, or when reading the base
        /// values threw; DimErrorStatus then holds the status.
        /// </summary>
        private bool _DimError;
        private DimStatusConstants _DimErrorStatus;

        /// <summary>
        /// SolidEdgeHandlerDimInfo: Stores a large amount of 
        /// basic (=non-graphical/non-3D) DimensionProxy values and properties
        /// </summary>
        /// <param name="SEDim">DimensionProxy object</param>
        public SEDimInfo(Dimension SEDim)
        {
            // A null dimension leaves every field at its default: null names, a zero value, empty
            // display text and no error flagged.
            if (SEDim != null) { GetBaseValues(SEDim); }
        }

        /// <summary>
        /// SolidEdgeHandlerDimInfo: Stores a large amount of 
        /// basic (=non-graphical/non-3D) DimensionProxy values and properties
        /// additionally stores the epression with its formatted real value
        /// </summary>
        /// <param name="SEDim">DimensionProxy object</param>
        public SEDimInfo(Dimension SEDim, bool DoGetDisplayValue)
        {
            if (SEDim != null)
            {
                GetBaseValues(SEDim);
                // Display text is read only after the base values. Its success is kept in
                // _ValidDisplayedValue and the text in _ValueDisplayed, which stays "" when the
                // read fails.
                if (DoGetDisplayValue)
                { _ValidDisplayedValue = GetDisplayValue(SEDim, out _ValueDisplayed); }
            }
        }

        public string Name { get { return _Name; } }
        public string DisplayName { get { return _DisplayName; } }
        public string SystemName { get { return _SystemName; } }
        public string VarTableName { get { return _VarTableName; } }
        public double Value { get { return _Value; } }
        public string DimValueDisplayed { get { return _ValueDisplayed; } }
        public bool ValidDisplayedValue { get { return _ValidDisplayedValue; } }
        public DimTypeConstants DimType { get { return _DimType; } }
        public bool IsAngular { get { return _IsDimAngular; } }
        public bool IsDriving { get { return _IsDriving; } }
        public bool IsPMI { get { return _IsPMI; } }
        public bool DimError { get { return _DimError; } }
        public DimStatusConstants DimErrorStatus { get { return _DimErrorStatus; } }
        /// <summary>
        /// Formatted again on every access from the stored value, which is already converted.
        /// </summary>
        public string DimValueString
        { get { return FormatValue(_Value, ValueDecimals, ShowTrailingZeros); } } // The formatted value

        /// <summary>
        /// Provides a humanly readable  DimensionProxy representation
        /// </summary>
        /// <returns>String with selected core properties</returns>
        public override string ToString()
        {
            // With default settings this gives text such as "Length1 (igLinearDim) = 25,
            // IsPMI=False".
            return string.Format("{0} ({1}) = {2}, IsPMI={3}",
            DisplayName, DimType.ToString(), DimValueString, IsPMI.ToString());
        }

        protected string FormatValue(double Value, int DecimalPlaces, bool ShowZeros)
        {
            string FormatString;
            StringBuilder Decimals = new StringBuilder("");
            // Builds a custom numeric pattern with DecimalPlaces placeholders after the point.
            // With 2 and ShowZeros true the pattern is "0.00", so 1.2 becomes "1.20"; with
            // ShowZeros false it is "0.##", so 1.2 becomes "1.2". The decimal separator follows
            // the current culture, because no format provider is passed.
            if (ShowZeros)
            {
                // A negative count makes StringBuilder.Insert throw ArgumentOutOfRangeException.
                Decimals.Insert(0, "0", DecimalPlaces);
                FormatString = "{0:0." + Decimals.ToString() + "}";
            }
            else
            {
                Decimals.Insert(0, "#", DecimalPlaces);
                FormatString = "{0:0." + Decimals.ToString() + "}";
            }

            return string.Format(FormatString, Value);

        }

        /// <summary>
        /// Get selected properties and values of the referenced DimensionProxy object
        /// </summary>
        /// <param name="SEDim">DimensionProxy object</param>
        private void GetBaseValues(Dimension SEDim)
        {
            // Any exception from the COM reads marks the dimension as a critical error; fields
            // filled before the failure keep the values they already got.
            try
            {
                _Name = SEDim.Name;
                _DisplayName = SEDim.DisplayName;
                _SystemName = SEDim.SystemName;
                _VarTableName = SEDim.VariableTableName;
                _DimType = SEDim.DimensionType;
                _IsDimAngular = GetAngularFlag(SEDim);
                // Only the driving status counts as driving; every other status gives false.
                _IsDriving = (SEDim.StatusOfDimension == DimStatusConstants.igDimDriving);
                // The PMI plane read is guarded on its own, so a failing read leaves _IsPMI at its
                // initial false without marking the whole dimension as failed.
                try
                {
                    _IsPMI = SEDim.PMIPlane != null;
                }
                catch { }

                // Reset first, so a dimension without an error reports the default status; only
                // the three error statuses below are copied.
                _DimErrorStatus = default(DimStatusConstants);
                _DimError = (SEDim.StatusOfDimension == DimStatusConstants.igDimUnderDriven
                    || SEDim.StatusOfDimension == DimStatusConstants.igDimOverDriven
                    || SEDim.StatusOfDimension == DimStatusConstants.igDimCriticalError);
                if (_DimError) { _DimErrorStatus = SEDim.StatusOfDimension; }



                // Angular values are converted from radians to degrees, e.g. π/2 gives 90; all
                // other values are scaled by 1000, e.g. 0.025 gives 25.
                if (_IsDimAngular)
                {   // in °
                    _Value = SEDim.Value * 180.0 / Math.PI;
                }
                else
                {   // in mm / in
                    _Value = SEDim.Value * 1000.0;
                }

                // Rounding to 8 places removes noise from the conversion, e.g. 24.999999999999996
                // becomes 25, so formatting and comparisons see the intended number.
                _Value = Math.Round(_Value, 8);
            }
            catch { _DimError = true; _DimErrorStatus = DimStatusConstants.igDimCriticalError; }
        }

        /// <summary>
        /// True only for the three angular types listed; GetBaseValues uses it to choose the degree
        /// conversion.
        /// </summary>
        private bool GetAngularFlag(Dimension SEDim)
        {
            switch (SEDim.DimensionType)
            {
                case DimTypeConstants.igAngularDim:
                case DimTypeConstants.igAngular3PointsDim:
                case DimTypeConstants.igOrdinateAngularDimType:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Get the formatted text/value of a dimension (practically expression with value)
        /// </summary>
        /// <param name="SEDim">Dimension</param>
        /// <param name="DimDisplayValue">The formatted text/expression with value given by reference</param>
        private bool GetDisplayValue(Dimension SEDim, out string DimDisplayValue)
        {
            // Declared outside the try, so both the normal path and the catch can release them.
            DisplayData SEDispData = null;
            DimStyle SEDimStyle = null;

            string SEDimText = "";
            string SEDimtextLower = "";

            bool SEDimTextValid = false;
            DimDisplayValue = "";
            // A blank display has no text to read, so the method returns false with "". This check
            // runs before the try, so an exception here reaches the caller.
            if (SEDim.DisplayType == DimDispTypeConstants.igDimDispBlank)
            {
                return false;
            }

            // Position and orientation outputs, with dummy collecting all other ref outputs; none
            // of them is used after the calls.
            Double iX = 0;
            Double iY = 0;
            Double iOrientation = 0;
            double dummy = 0;

            try
            {
                SEDispData = SEDim.GetDisplayData();

                // For a tolerance stack-up display, a second, lower text is read from the next
                // slot and later joined to the first with "/".
                bool IsDummy = (SEDim.DisplayType == DimDispTypeConstants.igDimDispTolStackUp);

                // Each type maps to a text slot. Linear, horizontal, ordinate linear, angular and
                // ordinate angular types read index 0; ordinate radial, parallel and ordinate
                // parallel read index 1; the diametric types depend on the style. Unlisted types
                // read nothing, so the result is false with "".
                switch (SEDim.DimensionType)
                {
                    case DimTypeConstants.igLinearDim:
                    case DimTypeConstants.igOrdinateLinearDimType:
                    case DimTypeConstants.igHorizDim:
                        SEDispData.GetTextAtIndex(0, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                        if (IsDummy)
                        {
                            SEDispData.GetTextAtIndex(1, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                        }

                        SEDimTextValid = true;
                        break;

                    case DimTypeConstants.igRadialDim:
                        // A radial dimension with a zero value reads no text, so the flag stays
                        // false and the result is "".
                        if (SEDim.Value != 0d)
                        {

                            SEDispData.GetTextAtIndex(0, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                            if (IsDummy)
                            {
                                SEDispData.GetTextAtIndex(1, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                            }
                            SEDimTextValid = true;
                        }
                        break;

                    case DimTypeConstants.igAngularDim:
                    case DimTypeConstants.igOrdinateAngularDimType:
                        SEDispData.GetTextAtIndex(0, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                        if (IsDummy)
                        {
                            SEDispData.GetTextAtIndex(1, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                        }

                        SEDimTextValid = true;
                        break;

                    case DimTypeConstants.igAngular3PointsDim:
                        // As with radial dimensions, a zero value reads no text and leaves the
                        // flag false.
                        if (SEDim.Value != 0d)
                        {
                            SEDispData.GetTextAtIndex(0, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                            if (IsDummy)
                            {
                                SEDispData.GetTextAtIndex(1, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                            }

                            SEDimTextValid = true;
                        }
                        break;
                    case DimTypeConstants.igDiametricDim:
                        // AutoSuppressDiameter chooses the slots: when it is set, the text is at 0
                        // and the lower text at 1; otherwise they are at 1 and 2.
                        SEDimStyle = SEDim.Style as DimStyle;
                        if (SEDimStyle.AutoSuppressDiameter)
                        {
                            SEDispData.GetTextAtIndex(0, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                            if (IsDummy)
                            {
                                SEDispData.GetTextAtIndex(1, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                            }

                            SEDimTextValid = true;

                        }
                        else
                        {
                            SEDispData.GetTextAtIndex(1, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                            if (IsDummy)
                            {
                                SEDispData.GetTextAtIndex(2, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                            }

                            SEDimTextValid = true;
                        }
                        break;

                    case DimTypeConstants.igOrdinateRadialDimType:

                        SEDispData.GetTextAtIndex(1, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                        if (IsDummy)
                        {
                            SEDispData.GetTextAtIndex(2, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                        }

                        SEDimTextValid = true;
                        break;

                    case DimTypeConstants.igRadialDiameterDimType:
                        // Same slot choice by AutoSuppressDiameter as in the diametric case.
                        SEDimStyle = SEDim.Style as DimStyle;
                        if (SEDimStyle.AutoSuppressDiameter)
                        {
                            SEDispData.GetTextAtIndex(0, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                            if (IsDummy)
                            {
                                SEDispData.GetTextAtIndex(1, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                            }

                            SEDimTextValid = true;
                        }
                        else
                        {
                            SEDispData.GetTextAtIndex(1, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                            if (IsDummy)
                            {
                                SEDispData.GetTextAtIndex(2, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                            }

                            SEDimTextValid = true;
                        }
                        break;

                    case DimTypeConstants.igParallelDim:

                        SEDispData.GetTextAtIndex(1, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);

                        if (IsDummy)
                        {
                            SEDispData.GetTextAtIndex(2, ref SEDimtextLower, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                        }

                        SEDimTextValid = true;
                        break;

                    case DimTypeConstants.igOrdinateParallelDimType:

                        // Unlike the other types, no lower text is read here, so a stack-up
                        // display yields the upper text followed by a bare "/", e.g. "12.5/".
                        SEDispData.GetTextAtIndex(1, ref SEDimText, ref iX, ref iY, ref iOrientation, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy, ref dummy);
                        SEDimTextValid = true;
                        break;
                }

                // Released before the result is built. The Dimension itself belongs to the caller
                // and is not released. ReleaseCOM skips the null style for types that never
                // fetched one.
                ReleaseCOM(SEDispData);
                ReleaseCOM(SEDimStyle);

                // For a stack-up display with upper "10" and lower "9.8", the result is "10/9.8".
                if (SEDimTextValid & IsDummy)
                {
                    DimDisplayValue = SEDimText + "/" + SEDimtextLower;
                }
                else
                {
                    DimDisplayValue = SEDimText;
                }

                return SEDimTextValid;
            }
            catch
            {
                // Releases whatever was fetched, then returns the flag as it stood when the
                // exception occurred, together with empty text.
                ReleaseCOM(SEDispData);
                ReleaseCOM(SEDimStyle);
                DimDisplayValue = "";
                return SEDimTextValid;
            }
        }

        /// <summary>
        /// Releases only COM wrappers; null and ordinary .NET objects are ignored.
        /// </summary>
        private void ReleaseCOM(object thisObject)
        {
            if (thisObject != null && Marshal.IsComObject(thisObject)) { Marshal.ReleaseComObject(thisObject); }
        }

    }
}
