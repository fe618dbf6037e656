/*
 * Reads a Solid Edge dimension and works out its tolerance: the upper and lower deviations, the
 * limits they give, and any fit class. The constructor first gets the unit and scale factor, then
 * checks whether the display type carries numbers. If it does, GetTolerances sets the class and
 * tolerance flags and sends the dimension to the linear or angular reader. Those readers fetch
 * tolerance texts either from the dimension itself or from a class-fit file, normalise signs and
 * units, and hand the texts to ParseTolerances, which fills the raw tolerances and limits. Values
 * are stored in Solid Edge internal units and multiplied by _ValueFactor only when they are shown.
 */
using SolidEdgeFrameworkSupport_VALRETIA;
using System;

namespace VALRETIA.SolidEdge.Basic
{
    public class SEDimToleranceInfo : SEDimInfo
    {
        /// <summary>
        /// Short aliases for the display-type constants, used as case labels in
        /// DimDisplTypeWithTolerance.
        /// </summary>
        private const DimDispTypeConstants DDTNominal = DimDispTypeConstants.igDimDispNominal;
        private const DimDispTypeConstants DDTBasic = DimDispTypeConstants.igDimDispBasic;
        private const DimDispTypeConstants DDTReference = DimDispTypeConstants.igDimDispReference;
        private const DimDispTypeConstants DDTBlank = DimDispTypeConstants.igDimDispBlank;
        private const DimDispTypeConstants DDTTolerance = DimDispTypeConstants.igDimDispTolerance;
        private const DimDispTypeConstants DDTLimits = DimDispTypeConstants.igDimDispLimits;
        private const DimDispTypeConstants DDTUnitTolerance = DimDispTypeConstants.igDimDispUnitTolerance;
        private const DimDispTypeConstants DDTClassfit = DimDispTypeConstants.igDimDispClassFit;
        private const DimDispTypeConstants DDTClassAndTolerance = DimDispTypeConstants.igDimDispClassTolerance;
        private const DimDispTypeConstants DDTClassAndLimits = DimDispTypeConstants.igDimDispClassLimits;
        private const DimDispTypeConstants DDTHoleShaft = DimDispTypeConstants.igDimDispHoleShaft;
        private const DimDispTypeConstants DDTHoleShaftAndToleraces = DimDispTypeConstants.igDimDispHoleShaftTolerance;
        private const DimDispTypeConstants DDTHoleShaftTolerancesOnly = DimDispTypeConstants.igDimDispHoleShaftTolerancesOnly;
        private const DimDispTypeConstants DDTHoleCallout = DimDispTypeConstants.igDimDispDiamondWithTolerance;

        /// <summary>
        /// Chooses which class string is read for hole/shaft display types: the hole class
        /// (ReadTolOrHole) or the shaft class (ReadShaft). For the other class display types it has
        /// no effect.
        /// </summary>
        public enum ToleranceClassReadMode
        {
            ReadTolOrHole,
            ReadShaft
        }

        /// <summary>
        /// 1 for linear dimensions and 2 for angular ones, set in ReadUnitInfos, which uses it to
        /// pick the length or angle factor.
        /// </summary>
        private int _DimUnits;
        private string _UnitName;
        /// <summary>
        /// Multiplier from internal units to display units, e.g. 1000 for millimetres or about
        /// 57.2958 for degrees. Every display value is raw times this factor, and parsed tolerances
        /// are divided by it.
        /// </summary>
        private double _ValueFactor;
        /// <summary>
        /// Dimension value in internal units as read from the dimension (metres or radians, going
        /// by the factors below).
        /// </summary>
        private double _RawValue;
        /// <summary>
        /// Tolerances in internal units, so UpperTol and LowerTol must scale them by _ValueFactor.
        /// </summary>
        private double _RawUpperTol;
        private double _RawLowerTol;
        private DimLinearUnitConstants _PLinUnitType;
        private DimLinearUnitConstants _PLinTolUnitType;
        private DimAngularUnitConstants _PAngUnitType;
        private DimAngularUnitConstants _PAngTolUnitType;
        private bool _HasClass;
        private bool _HasUserDefinedClass;
        private bool _HasHoleShaftClass;
        private bool _HasTolerance;
        /// <summary>
        /// Error flags for each side. When set, the string properties show the raw text or "?" in
        /// place of a formatted number.
        /// </summary>
        private bool _UTolErrorFound = false;
        private bool _LTolErrorFound = false;
        /// <summary>
        /// Tolerance texts exactly as read from the dimension or the class file. UpperTolString and
        /// LowerTolString return them when that side failed.
        /// </summary>
        private string _UpperTolText;
        private string _LowerTolText;
        /// <summary>
        /// Working copies of the tolerance texts after sign, empty-value and unit cleanup. These
        /// are the texts that get parsed.
        /// </summary>
        private string _UpperCorrectedText;
        private string _LowerCorrectedText;
        /// <summary>
        /// Limits in internal units: nominal plus tolerance, or 0 for a side that failed to parse.
        /// </summary>
        private double _UpperLimit;
        private double _LowerLimit;

        #region Constructors

        /// <summary>
        /// The base constructor runs first, then the unit info, then the tolerances. This order
        /// matters because ParseTolerances divides by the _ValueFactor set in ReadUnitInfos. With a
        /// null dimension, every field keeps its default.
        /// </summary>
        public SEDimToleranceInfo(Dimension SEDim, bool DoGetDisplayValue, ToleranceClassReadMode ClassReadMode) :
            base(SEDim, DoGetDisplayValue)
        {
            if (SEDim != null)
            {
                ReadUnitInfos(SEDim);
                bool CanUseDisplayValue;
                // Tolerances are read only for display types that carry numbers and, for angular
                // or thickness dimensions, only when the value is not zero.
                if (DimDisplTypeWithTolerance(SEDim, out CanUseDisplayValue))
                {
                    try
                    {
                        GetTolerances(SEDim, ClassReadMode);
                    }
                    catch (Exception ex)
                    {
                        // Any exception from reading the dimension or the class file is kept as
                        // the error message, and both sides are marked as failed, so the string
                        // properties fall back to the raw texts.
                        _TolError = ex.Message;
                        _UTolErrorFound = _LTolErrorFound = true;
                    }
                }
            }
        }

        /// <summary>
        /// Uses ReadTolOrHole, so hole/shaft dimensions report the hole class.
        /// </summary>
        public SEDimToleranceInfo(Dimension SEDim, bool DoGetDisplayValue) :
            this(SEDim, DoGetDisplayValue, ToleranceClassReadMode.ReadTolOrHole)
        {
        }
        #endregion

        #region Properties

        /// <summary>
        /// Decimal place count of the displayed tolerances
        /// </summary>
        public static int ToleranceDecimals { get; set; }

        /// <summary>
        /// Displayed tolerances should be pre-ceeded by a plus sign, if plus
        /// </summary>
        public static bool ToleranceShowPlus { get; set; } = true;

        /// <summary>
        /// Format zero tolerances with the current "ToleranceDecimals", "ShowTrailingZeros" and a leading blank
        /// </summary>
        public static bool ToleranceFormatZeroValue { get; set; } = false;

        /// <summary>
        /// Decimal place count of the displayed limits
        /// </summary>
        public static int LimitDecimals { get; set; }

        /// <summary>
        /// Adresse mm, allow a tolerance that has a unit in it
        /// </summary>
        public static bool ProcessUnitTolerances { get; set; }

        /// <summary>
        /// Enable processing of a limit dimension (otherwise read a dimension as having the limit parameters as the tolerance limits)
        /// </summary>
        public static bool ProcessLimitTolerances { get; set; }

        /// <summary>
        /// Initial setting of SEClassesFile (path, name) for the current instance - can be changed later in the controller
        /// </summary>
        public static string SEClassesFile { get; set; }

        /// <summary>
        /// Info about whether the tolerance definition was a user defined class
        /// </summary>
        public bool HasUsedDefinedClass { get { return _HasUserDefinedClass; } }

        /// <summary>
        /// Info about whether the tolerance definition was a Shaft-Hole combination
        /// </summary>
        public bool HasHoleShaftClass { get { return _HasHoleShaftClass; } }

        /// <summary>
        /// Tolerance class string
        /// </summary>
        public string Class { get { return _Class; } }

        /// <summary>
        /// Tolerance class string
        /// </summary>
        private string _Class = "";

        /// <summary>
        /// Empty unless a step failed. Set by the constructor's catch, by the readers ("Limits not
        /// allowed", "Class file not found", "Unhandled") and by ParseTolerances.
        /// </summary>
        public string TolErrorMessage { get { return _TolError; } }
        private string _TolError = "";
        #endregion

        #region Public Functions and Values

        /// <summary>
        /// Return the current dimension value, changed into the currently selected unit
        /// </summary>
        /// <returns>Dimension value, changed into the currently selected unit</returns>
        public double Value => _RawValue * _ValueFactor;

        /// <summary>
        /// Round the current SE value by a specified decimal places
        /// </summary>
        /// <returns>Input value rounded by the specified decimal places</returns>
        public double RoundedInternalValue(int decimals) => ToRoundedInternalValue(_RawValue, decimals);

        /// <summary>
        /// Uses the base class's shared ValueDecimals and ShowTrailingZeros settings, not the
        /// tolerance settings.
        /// </summary>
        public string DimValueString => FormatValue(_RawValue * _ValueFactor, SEDimInfo.ValueDecimals, SEDimInfo.ShowTrailingZeros);
        public int DimUnits { get { return _DimUnits; } }
        public string UnitName { get { return _UnitName; } }
        public double InternalValue { get { return _RawValue; } }

        /// <summary>
        /// The primary linear unit from the dimension style, exposed as its underlying integer.
        /// </summary>
        public int LinearUnitType
        {
            get { return (int)_PLinUnitType; }
        }
        /// <summary>
        /// The angular unit from the dimension style, exposed as its underlying integer. It is read
        /// for linear dimensions too.
        /// </summary>
        public int AngularUnitType
        {
            get { return (int)_PAngUnitType; }
        }

        /// <summary>
        /// Check whether the tolerance definition was a class
        /// </summary>
        /// <returns>Whether the tolerance definition is a class</returns>
        public bool HasClass { get { return _HasClass; } }

        /// <summary>
        /// Check whether the dimension has a tolerance
        /// </summary>
        /// <returns>Whether the dimension has a tolerance</returns>
        public bool HasTolerance { get { return _HasTolerance; } }

        /// <summary>
        /// Check for existing tolerance error
        /// </summary>
        /// <returns>Tolerance error status</returns>
        public bool TolError { get { return (_UTolErrorFound || _LTolErrorFound); } }

        /// <summary>
        /// Get the (unchanged) upper tolerance
        /// </summary>
        /// <returns>Unchanged upper tolerance</returns>
        public double UpperTol => _RawUpperTol * _ValueFactor;

        /// <summary>
        /// Get the (unchanged) lower tolerance
        /// </summary>
        /// <returns>Unchanged lower tolerance</returns>
        public double LowerTol => _RawLowerTol * _ValueFactor;

        /// <summary>
        /// Get the (unchanged) upper tolerance limit
        /// </summary>
        /// <returns>Unchanged upper tolerance limit</returns>
        public double UpperLimit
        { 
            // Returned in internal units with no factor applied, unlike UpperTol. Use
            // UpperLimitString or ToUserDisplayValue for display.
            get { return _UpperLimit; }
        }

        /// <summary>
        /// Get the (unchanged) lower tolerance limit
        /// </summary>
        /// <returns>Unchanged lower tolerance limit</returns>
        public double LowerLimit
        {
            // Internal units, as with UpperLimit. It equals the nominal value when no tolerance
            // was parsed.
            get { return _LowerLimit; }
        }

        /// <summary>
        /// Get the upper tolerance, formatted by the parameter "Tolerance"
        /// </summary>
        /// <returns>A formatted string with the upper tolerance</returns>
        public string UpperTolString
        {
            // Failed side: the raw text. Zero: " 0", or a blank plus the formatted zero when
            // ToleranceFormatZeroValue is set. Positive with ToleranceShowPlus: "+" then the
            // formatted value. Otherwise the formatted value, whose own minus sign covers
            // negatives. Example: raw 0.0001 m with factor 1000 gives "+" followed by 0.1
            // formatted to ToleranceDecimals.
            get { return (_UTolErrorFound) ? _UpperTolText : 
                    (_RawUpperTol == 0) ? (ToleranceFormatZeroValue) ?
                    " " + FormatValue(_RawUpperTol * _ValueFactor, SEDimToleranceInfo.ToleranceDecimals, SEDimInfo.ShowTrailingZeros):
                    " 0" :
                    (ToleranceShowPlus && (_RawUpperTol > 0)) ? 
                    "+" + FormatValue(_RawUpperTol * _ValueFactor, SEDimToleranceInfo.ToleranceDecimals, SEDimInfo.ShowTrailingZeros) : 
                    FormatValue(_RawUpperTol * _ValueFactor, SEDimToleranceInfo.ToleranceDecimals, SEDimInfo.ShowTrailingZeros); }
        }

        /// <summary>
        /// Get the lower tolerance, formatted by the parameter "Tolerance"
        /// </summary>
        /// <returns>A formatted string with the lower tolerance</returns>
        public string LowerTolString
        {
            // Same rules as UpperTolString, applied to the lower side. A positive lower tolerance
            // also gets a "+" when ToleranceShowPlus is set.
            get { return (_LTolErrorFound) ? _LowerTolText : 
                    (_RawLowerTol == 0) ? (ToleranceFormatZeroValue) ?
                    " " + FormatValue(_RawLowerTol * _ValueFactor, SEDimToleranceInfo.ToleranceDecimals, SEDimInfo.ShowTrailingZeros) :
                    " 0" :
                    (ToleranceShowPlus && (_RawLowerTol > 0)) ? 
                    "+" + FormatValue(_RawLowerTol * _ValueFactor, SEDimToleranceInfo.ToleranceDecimals, SEDimInfo.ShowTrailingZeros) : 
                    FormatValue(_RawLowerTol * _ValueFactor, SEDimToleranceInfo.ToleranceDecimals, SEDimInfo.ShowTrailingZeros); }
        }

        /// <summary>
        /// Get the upper tolerance limit, formatted by the parameter "Limit"
        /// </summary>
        /// <returns>A formatted string with the upper tolerance limit</returns>
        public string UpperLimitString
        {
            // Shows "?" for a failed side. Otherwise the internal limit is scaled to display units
            // and formatted with LimitDecimals.
            get { return (_UTolErrorFound) ? "?" : FormatValue(_UpperLimit * _ValueFactor, SEDimToleranceInfo.LimitDecimals, SEDimInfo.ShowTrailingZeros); }
        }

        /// <summary>
        /// Get the lower tolerance limit, formatted by the parameter "Limit"
        /// </summary>
        /// <returns>A formatted string with the lower tolerance limit</returns>
        public string LowerLimitString
        {
            // Same as UpperLimitString, using the lower error flag and limit.
            get { return (_LTolErrorFound) ? "?" : FormatValue(_LowerLimit * _ValueFactor, SEDimToleranceInfo.LimitDecimals, SEDimInfo.ShowTrailingZeros); }
        }

        /// <summary>
        /// Allows formatting with unit by switch, different precision
        /// </summary>
        /// <param name="Value"></param>
        /// <param name="ShowUnit"></param>
        /// <param name="DecimalPlaces"></param>
        /// <param name="ShowZeros"></param>
        /// <returns></returns>
        public string FormatValueEx(double Value, bool ShowUnit, int DecimalPlaces, bool ShowZeros)
        {
            // The value is formatted as given, with no scaling. With ShowUnit, a blank and the
            // unit name from ReadUnitInfos are appended, e.g. "12.5 mm".
            return (ShowUnit) ? 
                FormatValue(Value, DecimalPlaces, ShowZeros) + " " + UnitName :
                FormatValue(Value, DecimalPlaces, ShowZeros);
        }

        /// <summary>
        /// Convert a displayed value to the dimension internal sevalue
        /// </summary>
        /// <param name="DisplayValue"></param>
        public double ToInternalValue(double DisplayValue)
        {
            // Inverse of the display scaling: 25 shown in millimetres gives 25 / 1000 = 0.025
            // internal.
            return DisplayValue / _ValueFactor;
        }
        /// <summary>
        /// Convert a displayed value to the dimension internal value with a specfied rounding
        /// </summary>
        /// <param name="DisplayValue"></param>
        /// <param name="decimals"></param>
        /// <returns></returns>
        public double ToRoundedInternalValue(double InternalUnitsValue, int decimals)
        {
            // Rounds in display units and converts back, so the rounding follows the visible
            // decimals. Example: 0.0123456 m with factor 1000 gives 12.3456, rounded to 2 places
            // 12.35, returned as 0.01235.
            return Math.Round(InternalUnitsValue * _ValueFactor, decimals) / _ValueFactor;
        }
        /// <summary>
        /// Do transformation for user display of Solid Edge internal Values, corresponds to ToInternalValue(), without any rounding
        /// </summary>
        /// <param name="InternalValue"></param>
        /// <returns>without rounding, changed to user readable units</returns>
        public double ToUserDisplayValue(double InternalValue)
        {
            // Scales by the factor only, so the result matches Value for the raw value. It is the
            // reverse of ToInternalValue.
            return InternalValue * _ValueFactor;
        }

        #endregion

        #region Function

        /// <summary>
        /// Read the unit information about the dimension and selected unit options
        /// </summary>
        /// <param name="SEDim">Solid Edge Dimension object</param>
        private void ReadUnitInfos(Dimension SEDim)
        {
            // IsAngular comes from the base class, which has already run, so the dimension kind is
            // known before the style is read.
            if (IsAngular)
            {
                _DimUnits = 2;
            }
            else
            {
                _DimUnits = 1;
            }
            // The raw value is stored before the try block, so it is kept even if reading the
            // style fails.
            _RawValue = SEDim.Value;
            // If reading the style throws, the exception is swallowed, and the factor and unit
            // name keep whatever they held before.
            try
            {
                _PLinUnitType = SEDim.Style.PrimaryUnits;
                _PLinTolUnitType = SEDim.Style.PrimaryLinearToleranceUnits;
                _PAngUnitType = SEDim.Style.AngularUnits;
                _PAngTolUnitType = SEDim.Style.AngularToleranceUnits;
                // The tolerance unit types are stored, but only the primary linear or angular unit
                // chooses the factor.
                if (DimUnits == 1)
                {
                    _ValueFactor = GetLengthFactor(_PLinUnitType, out _UnitName);
                }
                else if (DimUnits == 2)
                {
                    _ValueFactor = GetAngularFactor(_PAngUnitType, out _UnitName);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Factors go from metres to the chosen unit: m 1, cm 100, mm 1000, in 1000/25.4 (about
        /// 39.37), ft 3.2808399. Fractional inches are scaled like decimal inches, and any other
        /// unit falls back to millimetres.
        /// </summary>
        private double GetLengthFactor(DimLinearUnitConstants LinUnits, out string UnitName)
        {
            UnitName = "";
            switch (LinUnits)
            {
                case (DimLinearUnitConstants.igMillimeters): 
                    UnitName = "mm"; 
                    return 1000;
                case (DimLinearUnitConstants.igInches):
                    UnitName = "in";
                    return 1000 / 25.4;
                case (DimLinearUnitConstants.igCentimeters):
                    UnitName = "cm";
                    return 100;
                case (DimLinearUnitConstants.igMeters):
                    UnitName = "m";
                    return 1;
                case (DimLinearUnitConstants.igFeet):
                    UnitName = "ft";
                    return 3.2808399;
                case (DimLinearUnitConstants.igFractionalInches):
                    UnitName = "in";
                    return 1000 / 25.4;
                default:
                    UnitName = "mm"; 
                    return 1000;
            }
        }
        /// <summary>
        /// Factors go from radians: rad 1, grad 400/2π, degrees 360/2π. Any other angular unit is
        /// treated as degrees.
        /// </summary>
        private double GetAngularFactor(DimAngularUnitConstants AngUnits, out string UnitName)
        {
            switch (AngUnits)
            {
                case (DimAngularUnitConstants.igRadians):
                    UnitName = "rad";
                    return 1;
                case (DimAngularUnitConstants.igGrads):
                    UnitName = "grad";
                    return 400 / (Math.PI * 2);
                case (DimAngularUnitConstants.igDegrees):
                    UnitName = "°";
                    return 360 / (Math.PI * 2);
                default:
                    UnitName = "°";
                    return 360 / (Math.PI * 2);
            }
        }

        /// <summary>
        /// Check the display type, accept only types that have numbers
        /// </summary>
        /// <param name="SEDim"></param>
        /// <param name="CanUseDisplayValue"></param>
        /// <returns></returns>
        private bool DimDisplTypeWithTolerance(Dimension SEDim, out bool CanUseDisplayValue)
        {
            // Nominal, basic, reference, blank and hole-callout types are rejected. Limits,
            // tolerance, class fit and every other type (unit tolerance, class and hole/shaft
            // variants) are accepted.
            bool result = false;
            switch (SEDim.DisplayType)
            {
                case DDTNominal:
                case DDTBasic:
                case DDTReference:
                case DDTBlank:
                case DDTHoleCallout:
                    CanUseDisplayValue = false;
                    result = false;
                    break;
                case DDTLimits:
                    CanUseDisplayValue = false;
                    result = true;
                    break;
                case DDTTolerance:
                case DDTClassfit:
                    CanUseDisplayValue = true;
                    result = true;
                    break;
                default:
                    CanUseDisplayValue = true;
                    result = true;
                    break;
            }
            // Even for an accepted type, an angular or thickness dimension whose value is exactly
            // 0 is skipped.
            if (result)
            {
                if (SEDim.DimensionType == DimTypeConstants.igAngularDimension)
                {
                    result = SEDim.Value != 0;
                }
                else if (SEDim.DimensionType == DimTypeConstants.igThicknessDimension)
                {
                    result = SEDim.Value != 0;
                }
            }
            return result;
        }

        /// <summary>
        /// Get the tolerance string
        /// </summary>
        /// <param name="Dim">Solid Edge Dimension object</param>
        private void GetTolerances(Dimension SEDim, ToleranceClassReadMode ClassReadMode)
        {
            // Resets the class, hole/shaft and error state before the flags are rebuilt.
            _Class = "";
            _HasHoleShaftClass = false;
            _UTolErrorFound = false;
            _LTolErrorFound = false;
            _TolError = "";
            // A dimension counts as a class in two cases: standard limits and fits with a
            // class-fit, class-tolerance or class-limits display, or non-standard with a class-fit
            // display.
            _HasClass = (SEDim.UseStandardLimitAndFitTolerance) && ((SEDim.DisplayType == DimDispTypeConstants.igDimDispClassFit) ||
                        (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassTolerance) ||
                        (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassLimits));
            _HasClass = _HasClass || ((!SEDim.UseStandardLimitAndFitTolerance) && (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassFit));
            _HasHoleShaftClass = (SEDim.DisplayType == DimDispTypeConstants.igDimDispHoleShaft) ||
                                 (SEDim.DisplayType == DimDispTypeConstants.igDimDispHoleShaftTolerance) ||
                                 (SEDim.DisplayType == DimDispTypeConstants.igDimDispHoleShaftTolerancesOnly);
            _HasTolerance = (SEDim.DisplayType == DimDispTypeConstants.igDimDispLimits) ||
                            (SEDim.DisplayType == DimDispTypeConstants.igDimDispTolerance) ||
                            (SEDim.DisplayType == DimDispTypeConstants.igDimDispUnitTolerance);
            // A non-standard dimension shown as class-tolerance is treated as a user-defined
            // class, whose deviations come from the dimension's own tolerance texts.
            _HasUserDefinedClass = (!SEDim.UseStandardLimitAndFitTolerance) && (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassTolerance);

            // Both limits start at the nominal value, so a dimension with no tolerance reports
            // nominal for both.
            _UpperLimit = _RawValue;
            _LowerLimit = _RawValue;

            // Angular: a user-defined class goes to GetAngularClass and a plain tolerance to
            // GetAngularTolerance. Other angular class types read nothing.
            if (IsAngular)
            {
                if (_HasUserDefinedClass)
                {
                    GetAngularClass(SEDim, ClassReadMode);
                }
                else if (_HasTolerance)
                {
                    GetAngularTolerance(SEDim);
                }
            }
            else
            {
                // Linear: standard classes and hole/shaft fits go through the class file. A
                // user-defined class can only reach the else branch here, where it is read like an
                // ordinary tolerance.
                if (_HasClass || _HasHoleShaftClass)
                {
                    GetLinearClass(SEDim, ClassReadMode);
                }
                else if (_HasTolerance || _HasUserDefinedClass)
                {
                    GetLinearTolerance(SEDim);
                }
            }
            // For a user-defined class the symbol becomes the class name, and HasClass is set even
            // if parsing failed.
            if (_HasUserDefinedClass)
            {
                _Class = SEDim.PrimaryToleranceSymbol;
                _HasClass = true;
            }
        }

        /// <summary>
        /// Only non-standard dimensions are read here. Each display type fetches its texts and
        /// normalises them, or records an error and marks both texts "E".
        /// </summary>
        private void GetLinearTolerance(Dimension SEDim)
        {
            if (!SEDim.UseStandardLimitAndFitTolerance)
            {
                switch (SEDim.DisplayType)
                {
                    case DimDispTypeConstants.igDimDispTolerance:
                    case DimDispTypeConstants.igDimDispClassTolerance:
                        GetPrimaryTolerances(SEDim);
                        // Plain tolerances get a minus sign on an unsigned lower value, as
                        // CorrectSigns shows.
                        CorrectSigns(ref _UpperCorrectedText, ref _LowerCorrectedText);
                        break;
                    case DimDispTypeConstants.igDimDispUnitTolerance:
                        if (ProcessUnitTolerances)
                        {
                            GetPrimaryTolerances(SEDim);
                            // Unit tolerances are left unsigned. Empty sides become "0" before the
                            // " mm" or degree suffix is removed.
                            ChangeEmptyToZero(ref _UpperCorrectedText, ref _LowerCorrectedText);
                            RemoveTrailingUnits(true, ref _UpperCorrectedText, ref _LowerCorrectedText);
                        }
                        else
                        {
                            _TolError = "Unit Tolerances not allowed";
                            _UpperCorrectedText = "E";
                            _LowerCorrectedText = "E";
                        }
                        break;
                    case DimDispTypeConstants.igDimDispLimits:
                        if (ProcessLimitTolerances)
                        {
                            GetPrimaryTolerances(SEDim);
                            RemoveTrailingUnits(false, ref _UpperCorrectedText, ref _LowerCorrectedText);
                        }
                        else
                        {
                            _TolError = "Limits not allowed";
                            _UpperCorrectedText = "E";
                            _LowerCorrectedText = "E";
                        }
                        break;
                }
            }
            // An empty error message is the signal to parse. Any message set above skips parsing
            // and marks both sides as failed.
            if (_TolError == String.Empty)
            {
                ParseTolerances(_UpperCorrectedText, _LowerCorrectedText);
            }
            else
            {
                _UTolErrorFound = true;
                _LTolErrorFound = true;
            }
        }

        /// <summary>
        /// Standard class and hole/shaft types take the class name from the dimension and look up
        /// its deviations in the class file. A non-standard class-fit does the same with the
        /// tolerance symbol. Any other non-standard type is marked "Unhandled".
        /// </summary>
        private void GetLinearClass(Dimension SEDim, ToleranceClassReadMode ClassReadMode)
        {
            if (SEDim.UseStandardLimitAndFitTolerance)
            {
                if ((SEDim.DisplayType == DimDispTypeConstants.igDimDispClassFit) ||
                    (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassTolerance) ||
                    (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassLimits))
                {
                    _Class = SEDim.PrimaryToleranceSymbol;
                    GetPrimaryClass(SEDim);
                }
                else if ((SEDim.DisplayType == DimDispTypeConstants.igDimDispHoleShaft) ||
                         (SEDim.DisplayType == DimDispTypeConstants.igDimDispHoleShaftTolerance) ||
                         (SEDim.DisplayType == DimDispTypeConstants.igDimDispHoleShaftTolerancesOnly))
                {
                    // The read mode chooses the hole or the shaft class string, and the same file
                    // lookup then gives that part's deviations.
                    if (ClassReadMode == ToleranceClassReadMode.ReadTolOrHole)
                    {
                        _Class = SEDim.HoleClassString;
                        GetPrimaryClass(SEDim);
                    }
                    else if (ClassReadMode == ToleranceClassReadMode.ReadShaft)
                    {
                        _Class = SEDim.ShaftClassString;
                        GetPrimaryClass(SEDim);
                    }
                }
            }
            else
            {
                if (SEDim.DisplayType == DimDispTypeConstants.igDimDispClassFit)
                {
                    _Class = SEDim.PrimaryToleranceSymbol;
                    GetPrimaryClass(SEDim);
                }
                else
                {
                    _Class = "";
                    _TolError = "Unhandled";
                    _UTolErrorFound = true;
                    _LTolErrorFound = true;
                }
            }
            // Parsing is skipped when the class was unhandled or GetPrimaryClass found no file,
            // since both sides are already marked as failed.
            if (!_UTolErrorFound && !_LTolErrorFound)
            {
                ParseTolerances(_UpperCorrectedText, _LowerCorrectedText);
            }
        }

        /// <summary>
        /// Works like GetLinearTolerance, except that class-tolerance is not a case here and unit
        /// tolerances keep empty sides empty instead of turning them into "0".
        /// </summary>
        private void GetAngularTolerance(Dimension SEDim)
        {
            if (!SEDim.UseStandardLimitAndFitTolerance)
            {
                switch (SEDim.DisplayType)
                {
                    case DimDispTypeConstants.igDimDispTolerance:
                        GetPrimaryTolerances(SEDim);
                        CorrectSigns(ref _UpperCorrectedText, ref _LowerCorrectedText);
                        break;
                    case DimDispTypeConstants.igDimDispUnitTolerance:
                        if (ProcessUnitTolerances)
                        {
                            GetPrimaryTolerances(SEDim);
                            RemoveTrailingUnits(true, ref _UpperCorrectedText, ref _LowerCorrectedText);
                        }
                        else
                        {
                            _TolError = "Unit Tolerances not allowed";
                            _UpperCorrectedText = "E";
                            _LowerCorrectedText = "E";
                        }
                        break;
                    case DimDispTypeConstants.igDimDispLimits:
                        if (ProcessLimitTolerances)
                        {
                            GetPrimaryTolerances(SEDim);
                            RemoveTrailingUnits(false, ref _UpperCorrectedText, ref _LowerCorrectedText);
                        }
                        else
                        {
                            _TolError = "Limits not allowed";
                            _UpperCorrectedText = "E";
                            _LowerCorrectedText = "E";
                        }
                        break;
                }
            }
            if (_TolError == String.Empty)
            {
                ParseTolerances(_UpperCorrectedText, _LowerCorrectedText);
            }
            else
            {
                _UTolErrorFound = true;
                _LTolErrorFound = true;
            }
        }

        /// <summary>
        /// Uses the linear tolerance reader because the switch there also covers class-tolerance.
        /// The tolerance symbol becomes the class only when both sides parse.
        /// </summary>
        private void GetAngularClass(Dimension SEDim, ToleranceClassReadMode ClassReadMode)
        {
            _Class = SEDim.PrimaryToleranceSymbol;
            GetLinearTolerance(SEDim);
            if (!_UTolErrorFound && !_LTolErrorFound)
            {
                _HasClass = true;
            }
        }

        /// <summary>
        /// Get the primary tolerance values
        /// </summary>
        /// <param name="Dim">Solid Edge Dimension object</param>
        private void GetPrimaryTolerances(Dimension SEDim)
        {
            // Missing texts become empty strings, so the later steps that use StartsWith and
            // EndsWith have a non-null string to work on.
            if (String.IsNullOrEmpty(SEDim.PrimaryUpperTolerance))
            {
                _UpperTolText = "";
            }
            else
            {
                _UpperTolText = SEDim.PrimaryUpperTolerance;
            }
            // The corrected copy starts equal to the raw text, and later steps change only the
            // copy.
            _UpperCorrectedText = _UpperTolText;

            if (String.IsNullOrEmpty(SEDim.PrimaryLowerTolerance))
            {
                _LowerTolText = "";
            }
            else
            {
                _LowerTolText = SEDim.PrimaryLowerTolerance;
            }
            _LowerCorrectedText = _LowerTolText;
        }

        /// <summary>
        /// Get the primary tolerance values for a class
        /// </summary>
        /// <param name="Dim">Solid Edge Dimension object</param>
        /// <returns></returns>
        private void GetPrimaryClass(Dimension SEDim)
        {
            // Looks up the deviations for the class at the base class's Value from the shared
            // class file. A missing file gives "E" texts and marks both sides as failed.
            if (System.IO.File.Exists(SEClassesFile))
            {
                SEClassFits SEFits = new SEClassFits();
                SEFits.FitsFileName = SEClassesFile;
                SEFits.GetFitTolerance(base.Value, _Class, out _UpperTolText, out _LowerTolText);
            }
            else
            {
                _TolError = "Class file not found";
                _UTolErrorFound = true;
                _LTolErrorFound = true;
                _UpperTolText = "E";
                _LowerTolText = "E";
            }

            // Copies the file results into the working texts that the caller parses.
            _UpperCorrectedText = _UpperTolText;
            _LowerCorrectedText = _LowerTolText;
        }

        /// <summary>
        /// An unsigned lower text is treated as a deviation below nominal: "0.05" becomes "-0.05".
        /// If the upper text is also empty it becomes "+", which parses as 0. Signed lower texts
        /// are left as they are.
        /// </summary>
        private void CorrectSigns(ref string WorkUpper, ref string WorkLower)
        {
            if ((!WorkLower.StartsWith("+")) && (!WorkLower.StartsWith("-")))
            {
                if (WorkUpper == String.Empty)
                {
                    WorkUpper = "+";
                }
                WorkLower = "-" + WorkLower;
            }
        }

        /// <summary>
        /// Example: upper "" and lower "0.1" become "0" and "0.1".
        /// </summary>
        private void ChangeEmptyToZero(ref string UpperTolText, ref string LowerTolText)
        {
            if (UpperTolText == string.Empty)
            {
                UpperTolText = "0";
            }
            if (LowerTolText == string.Empty)
            {
                LowerTolText = "0";
            }
        }
        /// <summary>
        /// Removes a trailing " mm" (blank plus two letters, 3 characters) in both modes, then a
        /// trailing degree sign. Example: "0.1 mm" becomes "0.1" and "0.5°" becomes "0.5".
        /// </summary>
        private void RemoveTrailingUnits(bool IsUnitTolerance, ref string UpperTolText, ref string LowerTolText)
        {
            if (IsUnitTolerance)
            {
                if (UpperTolText.EndsWith(" mm"))
                {
                    UpperTolText = UpperTolText.Substring(0, UpperTolText.Length - 3);
                }
                if (LowerTolText.EndsWith(" mm"))
                {
                    LowerTolText = LowerTolText.Substring(0, LowerTolText.Length - 3);
                }
            }
            else
            {
                if (UpperTolText.EndsWith(" mm"))
                {
                    UpperTolText = UpperTolText.Substring(0, UpperTolText.Length - 3);
                }
                if (LowerTolText.EndsWith(" mm"))
                {
                    LowerTolText = LowerTolText.Substring(0, LowerTolText.Length - 3);
                }
            }
            if (UpperTolText.EndsWith("°"))
            {
                UpperTolText = UpperTolText.Substring(0, UpperTolText.Length - 1);
            }
            if (LowerTolText.EndsWith("°"))
            {
                LowerTolText = LowerTolText.Substring(0, LowerTolText.Length - 1);
            }
        }

        /// <summary>
        /// "E" on both sides means the texts were never read, and the method stops with no limits
        /// changed.
        /// </summary>
        private void ParseTolerances(string UpperTolText, string LowerTolText)
        {
            _UTolErrorFound = (UpperTolText == "E");
            _LTolErrorFound = (LowerTolText == "E");
            if (_UTolErrorFound && _LTolErrorFound)
            {
                _TolError = "Undefined Tolerances";
                return;
            }

            //auf SE-UTol± prüfen
            if ((!String.IsNullOrEmpty(UpperTolText)) && (UpperTolText[0] == '±')
                && (UpperTolText == LowerTolText))
            {
                UpperTolText = "+" + UpperTolText.Substring(1);
                LowerTolText = "-" + UpperTolText.Substring(1); //es wird der Wert von UpperTolText mit - verwendet!
            }

            // ParseToleranceString returns true on failure, so its result is stored directly as
            // the error flag.
            _UTolErrorFound = ParseToleranceString(UpperTolText, out double UpperValue);

            _LTolErrorFound = ParseToleranceString(LowerTolText, out double LowerValue);

            // Each side is converted back to internal units and added to the nominal. Example:
            // 0.05 shown in mm with nominal 0.02 m gives tolerance 0.00005 and upper limit
            // 0.02005.
            if (!_UTolErrorFound)
            {
                _RawUpperTol = UpperValue / _ValueFactor;
                _UpperLimit = _RawValue + _RawUpperTol;
            }
            else
            {
                // A side that failed gets limit 0 and keeps its previous raw tolerance.
                _UpperLimit = 0;
            }
            if (!_LTolErrorFound)
            {
                _RawLowerTol = LowerValue / _ValueFactor;
                _LowerLimit = _RawValue + _RawLowerTol;
            }
            else
            {
                _LowerLimit = 0;
            }
            // One failed side is enough to set the message, but the other side keeps its parsed
            // value.
            if (_UTolErrorFound || _LTolErrorFound)
            {
                _TolError = "Tolerance parse failed";
            }
        }

        /// <summary>
        /// Same error checks as ParseTolerances. When both parse and the upper value is more than
        /// half the base value, both are taken as absolute limits and turned into deviations
        /// rounded to 5 places.
        /// </summary>
        private void ParseLimits(string UpperTolText, string LowerTolText)
        {
            _UTolErrorFound = (UpperTolText == "E");
            _LTolErrorFound = (LowerTolText == "E");
            if (_UTolErrorFound && _LTolErrorFound)
            {
                _TolError = "Undefined Tolerances";
                return;
            }

            _UTolErrorFound = ParseToleranceString(UpperTolText, out double UpperValue);

            _LTolErrorFound = ParseToleranceString(LowerTolText, out double LowerValue);

            if (!_UTolErrorFound && !_LTolErrorFound)
            {
                if (UpperValue > base.Value / 2)
                {
                    UpperValue = Math.Round(Math.Abs(UpperValue) - base.Value, 5);
                    LowerValue = Math.Round(Math.Abs(LowerValue) - base.Value, 5);
                }
            }
            else
            {
                _TolError = "Tolerance parse failed";
            }
        }

        /// <summary>
        /// Returns true when parsing fails. A lone "+" or "-" means zero. Commas are turned into
        /// dots and the text is parsed with en-US rules, so "+0,05" becomes 0.05. Text that still
        /// fails yields 0.
        /// </summary>
        private bool ParseToleranceString(string Tol, out double Value)
        {
            System.Globalization.CultureInfo tempCI = new System.Globalization.CultureInfo("en-US");
            bool result = false;
            if ((Tol == "-") || (Tol == "+"))
            {
                //PrimaryLowerTolerance = "-" oder PrimaryUpperTolerance = "+"
                Value = 0;
            }
            else
            {
                string Text = Tol;
                if (Text.Contains(","))
                {
                    Text = Text.Replace(",", ".");
                }
                if (Double.TryParse(Text, System.Globalization.NumberStyles.Number, tempCI, out double RawValue))
                {
                    Value = RawValue;
                }
                else
                {
                    Value = 0;
                    result = true;
                }
            }
            return result;
        }
        #endregion
    }
}
