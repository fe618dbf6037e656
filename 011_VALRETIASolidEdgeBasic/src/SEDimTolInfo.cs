/*
 * Reads the tolerance or class-of-fit data of a Solid Edge dimension and turns it into numeric
 * upper and lower tolerances and limits. A constructor first checks the display type, then
 * GetTolerances resets the state and sends the dimension down a linear or angular, tolerance or
 * class path. Tolerance paths read the primary tolerance texts, fix signs and strip units, and
 * ParseTolerances turns them into numbers added to the inherited Value. Class paths first look the
 * class up in a tab-separated fits table through SEClassFits. Static properties hold settings
 * shared by all instances, and failures are kept as flags and a message.
 */
using System;
using System.Linq;
using SolidEdgeFrameworkSupport_VALRETIA;
using System.IO;
using LumenWorks.Framework.IO.Csv;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>
    /// Extends SEDimInfo to handle Tolerances and Classes
    /// </summary>
    public class SEDimTolInfo : SEDimInfo
    {
        /// <summary>
        /// Controls how Class Tolerance displays are handled when reading them.
        ///  ReadTolOrHole:
        ///     Reads the tolerances for a Hole or Shaft
        ///  ReadShaft:
        ///     Reads the tolerances for a Shaft
        /// </summary>
        /// <remarks>
        /// This has no meaning for a linear dimension or tolerance
        /// because these Dimensions and Tolerances read the Valueis linear.
        /// </remarks>
        public enum ToleranceClassReadMode
        {
            /// <summary>
            /// ReadTolOrHole is the mode the two-argument constructor uses; the mode only matters
            /// for the hole/shaft display types in GetLinearClass.
            /// </summary>
            ReadTolOrHole = 0,
            ReadShaft = 1
        }

        #region Tolerance SE Constants
        //A few constants.
        private const DimDispTypeConstants DDTNominal = DimDispTypeConstants.igNominalDimension;
        private const DimDispTypeConstants DDTBasic = DimDispTypeConstants.igBasicDimension;
        private const DimDispTypeConstants DDTReference = DimDispTypeConstants.igReferenceDimension;
        private const DimDispTypeConstants DDTBlank = DimDispTypeConstants.igBlank;
        private const DimDispTypeConstants DDTTolerance = DimDispTypeConstants.igTolerance;
        private const DimDispTypeConstants DDTLimits = DimDispTypeConstants.igLimits;
        private const DimDispTypeConstants DDTUnitTolerance = DimDispTypeConstants.igUnitTolerance;
        private const DimDispTypeConstants DDTClassfit = DimDispTypeConstants.igClassOfFit;
        private const DimDispTypeConstants DDTClassAndTolerance = DimDispTypeConstants.igClassAndTolerance;
        private const DimDispTypeConstants DDTClassAndLimits = DimDispTypeConstants.igClassAndLimits;
        private const DimDispTypeConstants DDTHoleShaft = DimDispTypeConstants.igHoleShaft;
        private const DimDispTypeConstants DDTHoleShaftAndToleraces = DimDispTypeConstants.igHoleShaftAndTolerances;
        private const DimDispTypeConstants DDTHoleShaftTolerancesOnly = DimDispTypeConstants.igHoleShaftTolerancesOnly;
        private const DimDispTypeConstants DDTHoleCallout = DimDispTypeConstants.igHoleCallout;
        #endregion

        // Linear Dimension or Linear Tolerance Properties
        public static int ToleranceDecimals { get; set; }
        /// <summary>
        /// Shared by every instance: when true, a positive tolerance gets a leading plus in
        /// UpperTolString and LowerTolString.
        /// </summary>
        public static bool ToleranceShowPlus
        {
            get { return _ToleranceShowPlus; }
            set { _ToleranceShowPlus = value; }
        }
        private static bool _ToleranceShowPlus = true;
        /// <summary>
        /// When true, a zero tolerance is formatted with ToleranceDecimals after a leading space;
        /// when false it is shown as the fixed text " 0".
        /// </summary>
        public static bool ToleranceFormatZeroValue
        {
            get { return _ToleranceFormatZeroValue; }
            set { _ToleranceFormatZeroValue = value; }
        }
        private static bool _ToleranceFormatZeroValue = false;

        /// <summary>
        /// Decimals used by UpperLimitString and LowerLimitString; like ToleranceDecimals it is 0
        /// until set.
        /// </summary>
        public static int LimitDecimals { get; set; }

        /// <summary>
        /// While false, unit tolerances and limits are not parsed: the linear and angular tolerance
        /// paths record a message and mark both sides as failed instead.
        /// </summary>
        public static bool ProcessUnitTolerances { get; set; }
        public static bool ProcessLimitTolerances { get; set; }
        /// <summary>
        /// Path of the tab-separated class fits table read by GetPrimaryClass; if no file exists
        /// there, class lookups end with the message "Class file not found".
        /// </summary>
        public static string SEClassesFile { get; set; }

        /// <summary>
        /// Stays empty unless a class path or a user-defined class sets it.
        /// </summary>
        private string _Class = "";
        /// <summary>
        /// Empty means no error; the tolerance paths compare it with string.Empty to decide whether
        /// to parse.
        /// </summary>
        private string _TolError = "";

        /// <summary>
        /// Raw tolerance texts as read from the dimension or the fits table; the tolerance string
        /// getters return them unchanged when parsing failed.
        /// </summary>
        private string _UpperTolText;
        private string _LowerTolText;
        /// <summary>
        /// Working copies of the raw texts that the sign and unit corrections change before
        /// ParseTolerances reads them.
        /// </summary>
        private string _UpperCorrectedText;
        private string _LowerCorrectedText;
        private double _UpperTol;
        private double _LowerTol;
        /// <summary>
        /// Limits are the inherited Value plus each tolerance, so a lower tolerance has to carry
        /// its own minus sign to give a lower limit below Value.
        /// </summary>
        private double _UpperLimit;
        private double _LowerLimit;

        /// <summary>
        /// SEDimTolInfo constructor
        /// </summary>
        /// <param name="SEDim">A Dimension for which to get information</param>
        /// <param name="DoGetDisplayVale">
        /// Controls whether the ExecutiveDisplayValue is parsed. Setting this to false can speed performance
        /// when a numberic value from Solid Edge is not necessary
        /// </param>
        /// <param name="ClassReadMode">
        /// Controls whether the Tolerances or Class fit tolerances are used when the Dimension or Tolerance object
        /// generally has class fit tolerances (probably a "Shaft" or a "Hole").
        /// </param>
        public SEDimTolInfo(Dimension SEDim, bool DoGetDisplayValue, ToleranceClassReadMode ClassReadMode)
            : base(SEDim, DoGetDisplayValue)
        {
            // A null dimension leaves every tolerance field at its default, so the object reports
            // no class, no tolerance and no error.
            if (SEDim != null)
            {
                bool UseDisplayValue;
                // Only display types that carry a tolerance are read; an exception from the
                // dimension calls or the class lookup is kept as TolErrorMessage and flags both
                // sides as failed, so it is not thrown past this point.
                if (DimDisplTypeWithTolerance(SEDim, out UseDisplayValue))
                    try { GetTolerances(SEDim, ClassReadMode); }
                    catch (Exception ex) { _TolError = ex.Message; _UTolErrorFound = _LTolErrorFound = true; }
            }
        }
        /// <summary>
        /// SEDimTolInfo constructor
        /// This uses the default ReadTolOrHole ClassReadMode.
        /// </summary>
        /// <param name="SEDim">A Dimension for which to get information</param>
        /// <param name="DoGetDisplayVale">
        /// Controls whether the ExecutiveDisplayValue is parsed. Setting this to false can speed performance
        /// when a numberic value from Solid Edge is not necessary
        /// </param>
        public SEDimTolInfo(Dimension SEDim, bool DoGetDisplayValue)
            : base(SEDim, DoGetDisplayValue)
        {
            // Same steps as the three-argument constructor, with the hole class read for hole and
            // shaft displays.
            if (SEDim != null)
            {
                bool UseDisplayValue;
                if (DimDisplTypeWithTolerance(SEDim, out UseDisplayValue))
                    try { GetTolerances(SEDim, ToleranceClassReadMode.ReadTolOrHole); }
                    catch (Exception ex) { _TolError = ex.Message; _UTolErrorFound = _LTolErrorFound = true; }
            }
        }

        /// <summary>
        /// Returns HasClass
        /// </summary>
        public bool HasClass { get { return _HasClass; } }
        /// <summary>
        /// Set when a class of fit is shown; GetTolerances also sets it for a user-defined class
        /// after its tolerance path has run, whatever that path's result.
        /// </summary>
        private bool _HasClass;
        /// <summary>
        /// Returns HasUsedDefinedClass
        /// </summary>
        public bool HasUsedDefinedClass { get { return _HasUserDefinedClass; } }
        private bool _HasUserDefinedClass;
        /// <summary>
        /// Returns HasHoleShaftClass
        /// </summary>
        public bool HasHoleShaftClass { get { return _HasHoleShaftClass; } }
        /// <summary>
        /// Set for the three hole/shaft display types, whose class is chosen through ClassReadMode.
        /// </summary>
        private bool _HasHoleShaftClass;
        /// <summary>
        /// Returns HasTolerance
        /// </summary>
        public bool HasTolerance { get { return _HasTolerance; } }
        /// <summary>
        /// Set only for the tolerance, unit tolerance and limits display types.
        /// </summary>
        private bool _HasTolerance;

        /// <summary>
        /// returns the Class string for classed fit tolerances
        /// </summary>
        public string Class { get { return _Class; } }
        /// <summary>
        /// indicates that there is a problem parsing the PrimaryUpperTolerance or PrimaryLowerTolerance
        /// </summary>
        public bool TolError { get { return _UTolErrorFound || _LTolErrorFound; } }
        /// <summary>
        /// the text parser of the tolerances caused a failure
        /// </summary>
        public string TolErrorMessage { get { return _TolError; } }
        /// <summary>
        /// returns the upper tolerance value
        /// </summary>
        public double UpperTol { get { return _UpperTol; } }
        /// <summary>
        /// Failure flags for each side; TolError is true when either is set, and the string getters
        /// then return the raw text or "?".
        /// </summary>
        private bool _UTolErrorFound;
        private bool _LTolErrorFound;
        /// <summary>
        /// returns the lower tolerance value
        /// </summary>
        public double LowerTol { get { return _LowerTol; } }
        /// <summary>
        /// returns the upper tolerance limit
        /// </summary>
        public double UpperLimit { get { return _UpperLimit; } }
        /// <summary>
        /// returns the lower tolerance limit
        /// </summary>
        public double LowerLimit { get { return _LowerLimit; } }

        /// <summary>
        /// Returns string of the upper tolerance value in the form returned by SE 
        /// </summary>
        public string UpperTolString
        {
            get
            {
                // After a failure the text is returned as it was read, or "E" where a lookup gave
                // no value.
                if (_UTolErrorFound)
                    return _UpperTolText;
                else
                {
                    // Zero gets a leading space in place of a sign. With ToleranceShowPlus set, a
                    // value of 0.05 gets "+" before its formatted text, while a negative value
                    // gets no added prefix.
                    if (_UpperTol == 0.0)
                        if (ToleranceFormatZeroValue)
                            return " " + FormatValue(_UpperTol, ToleranceDecimals, SEDimInfo.ShowTrailingZeros);
                        else return " 0";
                    else if (ToleranceShowPlus && _UpperTol > 0) //mimic SE in this...
                        return "+" + FormatValue(_UpperTol, ToleranceDecimals, SEDimInfo.ShowTrailingZeros);
                    else
                        return FormatValue(_UpperTol, ToleranceDecimals, SEDimInfo.ShowTrailingZeros);
                }
            }
        }
        /// <summary>
        /// Returns string of the lower tolerance value in the form returned by SE 
        /// </summary>
        public string LowerTolString
        {
            get
            {

                // Same rules as UpperTolString, applied to the lower side.
                if (_LTolErrorFound)
                    return _LowerTolText;
                else
                {
                    if (_LowerTol == 0.0)
                        if (ToleranceFormatZeroValue)
                            return " " + FormatValue(_LowerTol, ToleranceDecimals, SEDimInfo.ShowTrailingZeros);
                        else return " 0";
                    else if (ToleranceShowPlus && _LowerTol > 0) //mimic SE in this...
                        return "+" + FormatValue(_LowerTol, ToleranceDecimals, SEDimInfo.ShowTrailingZeros);
                    else
                        return FormatValue(_LowerTol, ToleranceDecimals, SEDimInfo.ShowTrailingZeros);
                }
            }
        }

        /// <summary>
        /// Returns string of the upper limit in the form returned by SE 
        /// </summary>
        public string UpperLimitString
        {
            get
            {
                // A failed side gives "?" because its limit was set to 0.0 by ParseTolerances.
                if (_UTolErrorFound) return "?";
                else return FormatValue(_UpperLimit, LimitDecimals, SEDimInfo.ShowTrailingZeros);
            }
        }
        /// <summary>
        /// Returns string of the upper limt in the form returned by SE 
        /// </summary>
        public string LowerLimitString
        {
            get
            {
                // Same rule as UpperLimitString for the lower side.
                if (_LTolErrorFound) return "?";
                else return FormatValue(_LowerLimit, LimitDecimals, SEDimInfo.ShowTrailingZeros);
            }
        }

        #region Tolerance Getters

        /// <summary>
        /// Determines whether the display type of the Dimension carries a tolerance
        /// </summary>
        /// <param name="SEDim">The dimension to check</param>
        /// <param name="CanUseDisplayValue">indicates whether the display value can be used</param>
        private bool DimDisplTypeWithTolerance(Dimension SEDim, out bool CanUseDisplayValue)
        {
            bool WithTolerance;
            // Nominal, basic, reference, blank and hole callout displays carry no tolerance;
            // limits carry one but mark the display value as unusable; every other display type
            // counts as toleranced with a usable display value.
            switch (SEDim.DisplayType)
            {
                case DDTNominal:
                case DDTBasic:
                case DDTReference:
                case DDTBlank:
                case DDTHoleCallout:
                    CanUseDisplayValue = false;
                    WithTolerance = false;
                    break;
                case DDTLimits:
                    CanUseDisplayValue = false;
                    WithTolerance = true;
                    break;
                default:
                    CanUseDisplayValue = true;
                    WithTolerance = true;
                    break;
            }

            if (WithTolerance)
            {
                // A coordinate or angular coordinate dimension whose value is 0.0 is treated as
                // untoleranced even when its display type carries a tolerance.
                if (SEDim.DimensionType == DimTypeConstants.igDimTypeAngularCoordinate ||
                    SEDim.DimensionType == DimTypeConstants.igDimTypeCoordinate)
                    WithTolerance = SEDim.Value != 0.0;
            }
            return WithTolerance;
        }

        /// <summary>
        /// This is the main controller module for geting tolerances.  It handles defaults and sets 
        /// initial values
        /// </summary>
        /// <param name="SEDim">The dimension that is the subject of this get</param>
        private void GetTolerances(Dimension SEDim, ToleranceClassReadMode ClassReadMode)
        {
            // Everything is reset first so no result of an earlier read survives when a path
            // returns early or fails.
            _Class = "";
            _UpperTol = 0.0;
            _LowerTol = 0.0;
            _HasHoleShaftClass = false;

            _UTolErrorFound = false;
            _LTolErrorFound = false;
            _TolError = "";

            bool StandardClass = SEDim.UseStandardLimitAndFitTolerance;
            DimDispTypeConstants DimDispType = SEDim.DisplayType;

            // Standard fits count as a class for class of fit, class and tolerance, and class and
            // limits; non-standard fits count only for class of fit, because a non-standard class
            // and tolerance is the user-defined class read from its displayed tolerances.
            _HasClass = (StandardClass && (DimDispType == DimDispTypeConstants.igClassOfFit ||
                DimDispType == DimDispTypeConstants.igClassAndTolerance ||
                DimDispType == DimDispTypeConstants.igClassAndLimits)) ||
                (!StandardClass && DimDispType == DimDispTypeConstants.igClassOfFit);
            _HasHoleShaftClass = (DimDispType == DimDispTypeConstants.igHoleShaft ||
                DimDispType == DimDispTypeConstants.igHoleShaftAndTolerances ||
                DimDispType == DimDispTypeConstants.igHoleShaftTolerancesOnly);
            _HasTolerance = (DimDispType == DimDispTypeConstants.igLimits ||
                DimDispType == DimDispTypeConstants.igTolerance ||
                DimDispType == DimDispTypeConstants.igUnitTolerance);
            _HasUserDefinedClass = !StandardClass && DimDispType == DimDispTypeConstants.igClassAndTolerance;

            // Angular dimensions handle only user-defined classes and plain tolerances; other
            // angular displays return with nothing read. Linear dimensions go to the class path
            // for standard or hole/shaft classes and to the tolerance path for tolerances and
            // user-defined classes.
            if (IsAngular)
                if (_HasUserDefinedClass)
                    GetAngularClass(SEDim, ClassReadMode);
                else if (_HasTolerance)
                    GetAngularTolerance(SEDim);
                else
                    return;
            else if (_HasClass || _HasHoleShaftClass)
                GetLinearClass(SEDim, ClassReadMode);
            else if (_HasTolerance || _HasUserDefinedClass)
                GetLinearTolerance(SEDim);
            else
                return;

            // A user-defined class takes its name from the tolerance symbol once its numbers have
            // been read through a tolerance path.
            if (_HasUserDefinedClass)
            {
                _Class = SEDim.PrimaryToleranceSymbol;
                _HasClass = true;
            }
        }

        /// <summary>
        /// Process Linear Dimension or Tolerance
        /// </summary>
        /// <param name="SEDim">current Dimension or Tolerance</param>
        private void GetLinearTolerance(Dimension SEDim)
        {
            // Only non-standard fits are read here; with standard fits the switch is skipped and
            // the corrected texts go to the parser as they stand.
            if (!SEDim.UseStandardLimitAndFitTolerance)
                switch (SEDim.DisplayType)
                {
                    case DimDispTypeConstants.igTolerance:
                    // Class and tolerance arrives here for user-defined classes, whose numbers are
                    // the displayed tolerances.
                    case DimDispTypeConstants.igClassAndTolerance:
                        GetPrimaryTolerances(SEDim);
                        // A bare lower value is made negative, e.g. upper "0.2" and lower "0.1"
                        // become "0.2" and "-0.1".
                        CorrectSigns(ref _UpperCorrectedText, ref _LowerCorrectedText);
                        break;
                    case DimDispTypeConstants.igUnitTolerance:
                        if (ProcessUnitTolerances)
                        {
                            GetPrimaryTolerances(SEDim);
                            // Empty unit tolerance texts become "0" before the units are cut, so
                            // an empty side parses as zero.
                            ChangeEmptyToZero(ref _UpperCorrectedText, ref _LowerCorrectedText);
                            RemoveTrailingUnits(true, ref _UpperCorrectedText, ref _LowerCorrectedText);
                        }
                        else
                        {
                            // The "E" texts match the markers ParseTolerances uses, but because a
                            // message is set here, both sides are flagged directly below and
                            // parsing is skipped.
                            _TolError = "Unit Tolerances not allowed";
                            _UpperCorrectedText = "E";
                            _LowerCorrectedText = "E";
                        }
                        break;
                    case DimDispTypeConstants.igLimits:
                        if (ProcessLimitTolerances)
                        {
                            GetPrimaryTolerances(SEDim);
                            // Limit texts may end in " mm" or a degree sign; these endings are cut
                            // so the numbers parse.
                            RemoveTrailingUnits(false, ref _UpperCorrectedText, ref _LowerCorrectedText);
                        }
                        else
                        {
                            _TolError = "Limits not allowed";
                            _UpperCorrectedText = "E";
                            _LowerCorrectedText = "E";
                        }
                        break;
                    default:
                        break;
                }

            // Any message set above marks both sides failed; otherwise the corrected texts become
            // numbers and limits.
            if (_TolError == string.Empty)
                ParseTolerances(_UpperCorrectedText, _LowerCorrectedText);
            else
            {
                _UTolErrorFound = true;
                _LTolErrorFound = true;
            }
        }

        /// <summary>
        /// Process Linear Standard Class Fit Tolerance
        /// </summary>
        /// <param name="SEDim">current Dimension or Class Tolerance</param>
        private void GetLinearClass(Dimension SEDim, ToleranceClassReadMode ClassReadMode)
        {
            // Standard fits: class-of-fit displays look up the tolerance symbol, while hole/shaft
            // displays look up the hole or shaft class string.
            if (SEDim.UseStandardLimitAndFitTolerance)
            {
                if (SEDim.DisplayType == DimDispTypeConstants.igClassAndLimits ||
                    SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance ||
                    SEDim.DisplayType == DimDispTypeConstants.igClassOfFit)
                {
                    _Class = SEDim.PrimaryToleranceSymbol;  //Class of Fit for the name
                    GetPrimaryClass(SEDim);
                }
                else if (SEDim.DisplayType == DimDispTypeConstants.igHoleShaft ||
                    SEDim.DisplayType == DimDispTypeConstants.igHoleShaftAndTolerances ||
                    SEDim.DisplayType == DimDispTypeConstants.igHoleShaftTolerancesOnly)
                {
                    // ClassReadMode picks whether the hole or the shaft class string becomes the
                    // lookup key.
                    switch (ClassReadMode)
                    {
                        case ToleranceClassReadMode.ReadTolOrHole:
                            _Class = SEDim.HoleClassString;
                            GetPrimaryClass(SEDim);
                            break;
                        case ToleranceClassReadMode.ReadShaft:
                            _Class = SEDim.ShaftClassString;
                            GetPrimaryClass(SEDim);
                            break;
                    }
                }
            }
            else if (SEDim.DisplayType == DimDispTypeConstants.igClassOfFit)
            {
                _Class = SEDim.PrimaryToleranceSymbol;  //Class of Fit for the name
                GetPrimaryClass(SEDim);
            }
            else
            {
                _Class = "";
                _TolError = "Unhandled";
                _UTolErrorFound = true;
                _LTolErrorFound = true;
            }

            // GetPrimaryClass flags both sides when the fits file is missing, so parsing is
            // skipped; a failed table lookup instead returns "E" texts, which ParseTolerances
            // flags.
            if (!_UTolErrorFound && !_LTolErrorFound)
                ParseTolerances(_UpperCorrectedText, _LowerCorrectedText);
        }

        /// <summary>
        /// Process Angular Dimension or Tolerance
        /// </summary>
        /// <param name="SEDim">current Dimension or Tolerance</param>
        private void GetAngularTolerance(Dimension SEDim)
        {
            // Same steps as GetLinearTolerance but without the class and tolerance case, and unit
            // tolerance texts go to RemoveTrailingUnits without the empty-to-"0" step of the
            // linear path.
            if (!SEDim.UseStandardLimitAndFitTolerance)
                switch (SEDim.DisplayType)
                {
                    case DimDispTypeConstants.igTolerance:
                        GetPrimaryTolerances(SEDim);
                        CorrectSigns(ref _UpperCorrectedText, ref _LowerCorrectedText);
                        break;
                    case DimDispTypeConstants.igUnitTolerance:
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
                    case DimDispTypeConstants.igLimits:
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
                    default:
                        break;
                }

            if (_TolError == string.Empty)
                ParseTolerances(_UpperCorrectedText, _LowerCorrectedText);
            else
            {
                _UTolErrorFound = true;
                _LTolErrorFound = true;
            }
        }

        /// <summary>
        /// Process Angular Class Fit Tolerance
        /// </summary>
        /// <param name="SEDim">current Dimension or Class Tolerance</param>
        private void GetAngularClass(Dimension SEDim, ToleranceClassReadMode ClassReadMode)
        {
            // The class name comes from the tolerance symbol and the numbers from the displayed
            // tolerances, read as for a linear dimension.
            _Class = SEDim.PrimaryToleranceSymbol;  //Class of Fit for the name
            GetLinearTolerance(SEDim);
            if (!_UTolErrorFound && !_LTolErrorFound) _HasClass = true;
        }

        /// <summary>
        /// Get the PrimaryUpperTolerance and PrimaryLowerTolerance
        /// These can be for either a Linear or Tolerance Dimension
        /// </summary>
        /// <param name="SEDim"></param>
        private void GetPrimaryTolerances(Dimension SEDim)
        {
            // Null or empty tolerance text is stored as "", so the later string checks never meet
            // null.
            if (string.IsNullOrEmpty(SEDim.PrimaryUpperTolerance))
                _UpperTolText = "";
            else
                _UpperTolText = SEDim.PrimaryUpperTolerance;
            // The raw text is kept apart from the corrected copy so error output can show what was
            // read.
            _UpperCorrectedText = _UpperTolText;

            if (string.IsNullOrEmpty(SEDim.PrimaryLowerTolerance))
                _LowerTolText = "";
            else
                _LowerTolText = SEDim.PrimaryLowerTolerance;
            _LowerCorrectedText = _LowerTolText;
        }

        private void GetPrimaryClass(Dimension SEDim)
        {
            // A new SEClassFits opens the fits file on each lookup, keyed by the inherited Value
            // and the current _Class.
            if (File.Exists(SEClassesFile))
            {
                SEClassFits Fits = new SEClassFits();
                Fits.FitsFileName = SEClassesFile;
                // The bool result is not used; a failed lookup shows up as "E" texts instead.
                Fits.GetFitTolerance(Value, _Class, out _UpperTolText, out _LowerTolText);
            }
            else
            {
                _TolError = "Class file not found";
                _UTolErrorFound = true;
                _LTolErrorFound = true;
                _UpperTolText = "E";
                _LowerTolText = "E";
            }

            // These copies run in both branches, so the "E" markers also reach the corrected
            // texts.
            _UpperCorrectedText = _UpperTolText;
            _LowerCorrectedText = _LowerTolText;
        }
        #endregion

        #region Tolerance String Corrections and Maniuplations
        /// <summary>
        /// ensures that the returns contain a + or a - sign
        /// </summary>
        /// <param name="WorkUpper">Upper tolerance</param>
        /// <param name="WorkLower">Lower tolerance</param>
        private void CorrectSigns(ref string WorkUpper, ref string WorkLower)
        {
            // Only a lower text without a sign is changed: it gets a minus, and an empty upper
            // becomes "+", which ParseToleranceString reads as 0. Example: "" and "0.1" become "+"
            // and "-0.1", giving 0 and -0.1.
            if (!WorkLower.StartsWith("+") && !WorkLower.StartsWith("-"))
            {
                if (WorkUpper == string.Empty) WorkUpper = "+";
                WorkLower = "-" + WorkLower;
            }
        }

        /// <summary>
        /// Corrects to "0" if the strings are empty
        /// </summary>
        /// <param name="UpperTolText">Upper tolerance</param>
        /// <param name="LowerTolText">Lower tolerance</param>
        private void ChangeEmptyToZero(ref string UpperTolText, ref string LowerTolText)
        {
            // Only exact empty strings change; whitespace or other text is left for the parser.
            if (UpperTolText == string.Empty) UpperTolText = "0";
            if (LowerTolText == string.Empty) LowerTolText = "0";
        }

        /// <summary>
        /// In cases where the tolerance text is a text string including a valid value
        /// Some tolerances including mm and/or ° trailing
        /// </summary>
        /// <param name="IsUnitTolerance">
        /// Unit tolerances have units while limit tolerances may have units and don't have 
        /// a \251 (degrees) sign.
        /// This allows the routine to process accordingly
        /// </param>
        /// <param name="UpperTolText">Upper tolerance</param>
        /// <param name="LowerTolText">Lower tolerance</param>
        private void RemoveTrailingUnits(bool IsUnitTolerance, ref string UpperTolText, ref string LowerTolText)
        {
            // Both branches cut a trailing " mm" (three characters with the space) the same way; a
            // trailing degree sign is then cut from either text. Example: "0.05 mm" becomes "0.05"
            // and "1.5°" becomes "1.5".
            if (IsUnitTolerance)
            {
                if (UpperTolText.EndsWith(" mm"))
                    UpperTolText = UpperTolText.Substring(0, UpperTolText.Length - 3);
                if (LowerTolText.EndsWith(" mm"))
                    LowerTolText = LowerTolText.Substring(0, LowerTolText.Length - 3);
            }
            else
            {
                if (UpperTolText.EndsWith(" mm"))
                    UpperTolText = UpperTolText.Substring(0, UpperTolText.Length - 3);
                if (LowerTolText.EndsWith(" mm"))
                    LowerTolText = LowerTolText.Substring(0, LowerTolText.Length - 3);
            }
            if (UpperTolText.EndsWith("°"))
                UpperTolText = UpperTolText.Substring(0, UpperTolText.Length - 1);
            if (LowerTolText.EndsWith("°"))
                LowerTolText = LowerTolText.Substring(0, LowerTolText.Length - 1);
        }
        #endregion

        #region Tolerance Parsers

        private void ParseTolerances(string UpperTolText, string LowerTolText)
        {
            // The literal "E" marks a side that could not be read; when both sides are "E" only
            // the message is set and the values keep their reset state. A single "E" fails in
            // ParseToleranceString below.
            _UTolErrorFound = UpperTolText == "E";
            _LTolErrorFound = LowerTolText == "E";

            if (_UTolErrorFound && _LTolErrorFound)
                _TolError = "Undefined Tolerances";
            else
            {
                // A symmetric tolerance given as the same "±" text on both sides is split into a
                // plus and a minus value. Example: "±0.1" on both becomes "+0.1" and "-0.1".
                if (!String.IsNullOrEmpty(UpperTolText) && UpperTolText[0] == '±' && UpperTolText == LowerTolText)
                {
                    UpperTolText = "+" + UpperTolText.Substring(1);
                    LowerTolText = "-" + UpperTolText.Substring(1);
                }
                // ParseToleranceString returns true on failure, so its result is the error flag
                // itself.
                _UTolErrorFound = ParseToleranceString(UpperTolText, out _UpperTol);
                _LTolErrorFound = ParseToleranceString(LowerTolText, out _LowerTol);

                // Example: Value 10, upper 0.05 and lower -0.02 give limits 10.05 and 9.98; a
                // failed side gets 0.0.
                if (!_UTolErrorFound)
                    _UpperLimit = Value + _UpperTol;
                else
                    _UpperLimit = 0.0;
                if (!_LTolErrorFound)
                    _LowerLimit = Value + _LowerTol;
                else
                    _LowerLimit = 0.0;

                if (_UTolErrorFound || _LTolErrorFound)
                    _TolError = "Tolerance parse failed";
            }
        }

        /// <summary>
        /// Like ParseTolerances but sets no limits; when the upper value exceeds half of Value,
        /// both numbers are taken as absolute limits and turned into offsets from Value. Example:
        /// Value 10 with texts "10.05" and "9.98" gives 0.05 and -0.02 after rounding to five
        /// decimals.
        /// </summary>
        private void ParseLimits(string UpperTolText, string LowerTolText)
        {
            _UTolErrorFound = UpperTolText == "E";
            _LTolErrorFound = LowerTolText == "E";

            if (_UTolErrorFound && _LTolErrorFound)
                _TolError = "Undefined Tolerances";
            else
            {
                _UTolErrorFound = ParseToleranceString(UpperTolText, out _UpperTol);
                _LTolErrorFound = ParseToleranceString(LowerTolText, out _LowerTol);
                if (!_UTolErrorFound && !_LTolErrorFound)
                {
                    //SE returns limits for strange things lie angular tolerances that don't make sense.
                    if (_UpperTol > Value / 2)
                    {
                        _UpperTol = Math.Round(Math.Abs(_UpperTol) - Value, 5);
                        _LowerTol = Math.Round(Math.Abs(_LowerTol) - Value, 5);
                    }
                }
                else
                    _TolError = "Tolerance parse failed";
            }
        }

        /// <summary>
        /// Returns true when the text cannot be read, with Value set to 0.0; this out parameter
        /// hides the inherited Value here. A lone "+" or "-" is zero without error; commas become
        /// dots and en-US rules apply, so "+0,05" gives 0.05 while "0.05 mm" fails.
        /// </summary>
        private bool ParseToleranceString(string Tol, out double Value)
        {
            System.Globalization.CultureInfo us = new System.Globalization.CultureInfo("en-US");
            string TolString;
            double TolValue;
            bool ParseError = false;
            if (Tol == "-" || Tol == "+")
                Value = 0.0;
            else
            {
                TolString = Tol;
                if (TolString.Contains(","))
                    TolString = TolString.Replace(",", ".");
                if (double.TryParse(TolString, System.Globalization.NumberStyles.Number, us, out TolValue))
                    Value = TolValue;
                else
                {
                    Value = 0.0;
                    ParseError = true;
                }
            }
            return ParseError;
        }
        #endregion
    }

    /// <summary>
    /// Looks up class-of-fit tolerances in a tab-separated table whose headers name the classes,
    /// whose first column holds size intervals written "low~high", and whose records come in pairs:
    /// the upper tolerance row followed by the lower tolerance row.
    /// </summary>
    internal class SEClassFits
    {
        /// <summary>
        /// The reader lives only for one GetFitTolerance call and is disposed and cleared at its
        /// end.
        /// </summary>
        CsvReader _csv;

        public string FitsFileName { get; set; }

        public bool GetFitTolerance(double DimValue, string DimClass, out string UpperTol, out string LowerTol)
        {
            int ClassColumn;
            int DimRow;

            bool OK = false;

            _csv = new CsvReader(new StreamReader(FitsFileName), true, '\t', '\u0014', '\u0014', '\\', ValueTrimmingOptions.None);
            _csv.MinFieldCount = 25;    //Limits/pairs + 1 for dimension
            // The column comes from the headers before any record is read; rows are then visited
            // in increasing order, first by the interval search and then for the upper and lower
            // cells.
            ClassColumn = GetColIndexOfKey(_csv, DimClass);
            DimRow = GetRowIndexOfKey(_csv, DimValue);
            // A class not among the headers gives column -1; reading that column fails into the
            // catch, so both outputs become "E" and the result stays false.
            if (DimRow >= 0)
            {
                try
                {
                    UpperTol = _csv[DimRow, ClassColumn];
                    LowerTol = _csv[DimRow + 1, ClassColumn];
                    OK = true;
                }
                catch
                {
                    LowerTol = "E";
                    UpperTol = "E";
                }
            }
            else
            {
                LowerTol = "E";
                UpperTol = "E";
            }
            _csv.Dispose();
            _csv = null;
            return OK;
        }

        private int GetColIndexOfKey(CsvReader Table, string Key)
        {
            try
            {
                // Gives the position of Key among the headers, or -1 when it is absent, when the
                // table has no headers or when reading them fails.
                if (Table.HasHeaders)
                    return Array.IndexOf(Table.GetFieldHeaders(), Key);
                else
                    return -1;
            }
            catch
            {
                return -1;
            }
        }

        private int GetRowIndexOfKey(CsvReader Table, double Key)
        {
            // Checks every second record from 0, since records come in upper/lower pairs. A -1 at
            // the first pair means not found; otherwise the search steps on while the value lies
            // above the pair's interval. Example: intervals "0~3" and "3~6" with Key 4 give 1 at
            // row 0 and 0 at row 2, so row 2 is returned. Running past the last record ends in the
            // catch with -1.
            int Row = 0;
            try
            {
                int KeyRow = IsInInterval(Table[Row, 0], Key);
                if (KeyRow == -1)
                    return -1;
                else if (KeyRow == 0)
                    return Row;
                else do
                    {
                        Row += 2;
                        KeyRow = IsInInterval(Table[Row, 0], Key);
                    } while (KeyRow > 0);
                return Row;
            }
            catch
            {
                return -1;
            }
        }

        private int IsInInterval(string IntervalString, double Val)
        {
            double LowVal;
            double HighVal;
            GetInterval(IntervalString, out LowVal, out HighVal);
            // Intervals are open below and closed above: for "3~6", 3 gives -1, 4.5 and 6 give 0,
            // and 7 gives 1.
            if (Val <= LowVal) return -1;
            if (Val > HighVal) return 1;
            return 0;
        }

        private void GetInterval(string IntervalString, out double LowVal, out double HighVal)
        {
            // Exactly two parts are needed; they are parsed with the current culture, unlike the
            // en-US parse of tolerance texts. Any other form gives -1 for both ends, so a Val
            // above -1 is reported as lying above that interval.
            string[] Vals = IntervalString.Split(new char[] { '~' });
            if (Vals.Length == 2)
                try
                {
                    LowVal = double.Parse(Vals[0]);
                    HighVal = double.Parse(Vals[1]);
                }
                catch
                {
                    LowVal = -1;
                    HighVal = -1;
                }
            else
            {
                LowVal = -1;
                HighVal = -1;
            }
        }
    }
}
