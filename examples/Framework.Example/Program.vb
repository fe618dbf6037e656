' Example of 009 (VALRETIA.Framework): NLS texts, ProgramOptions in each store (Ini, Xml,
' Config, Registry; private and global), geometry, Logging and the log4net indent converter,
' MathExt and StringExtensions. Prints what the library computes on the input in Data/.

Public Class ExampleOptions
    ''' <summary>
    ''' The property initialisers are what the first "read" line shows for any value the store
    ''' leaves alone. Items is created with the object, so the Add in ShowOptions appends to the
    ''' same list that was registered with ProgramOptions.
    ''' </summary>
    <Category("General"), DisplayName("Name")>
    Public Property Name As String = "none"
    <Category("General"), DisplayName("Count")>
    Public Property Count As Integer = 1
    <Category("General"), DisplayName("Factor")>
    Public Property Factor As Double = 1.0
    <Category("General"), DisplayName("Enabled")>
    Public Property Enabled As Boolean = False
    <Category("Lists"), DisplayName("Items")>
    Public Property Items As New List(Of String)

    ''' <summary>
    ''' Formats with InvariantCulture, so Factor always prints with a dot. The defaults give
    ''' "Name=none Count=1 Factor=1 Enabled=False Items=[]", and an empty list prints as [].
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format(CultureInfo.InvariantCulture, "Name={0} Count={1} Factor={2} Enabled={3} Items=[{4}]", Name, Count, Factor, Enabled, String.Join(",", Items))
    End Function
End Class

''' <summary>
''' Both values start empty and nothing in this program sets them, so any text printed for them
''' after InitializeGlobal was loaded from Global.INI.
''' </summary>
Public Class CompanyOptions
    <Category("Company"), DisplayName("Company name")>
    Public Property CompanyName As String = ""
    <Category("Company"), DisplayName("Default material")>
    Public Property Material As String = ""
End Class

Module Program
    Private DataDir As String
    ''' <summary>
    ''' Up to three decimals with trailing zeros dropped: 5.0 prints "5" and 0.92729 prints "0.927".
    ''' </summary>
    Private Const F As String = "0.###"

    Sub Main()
        ' Set before anything is printed, so numbers use a dot whatever the machine's regional
        ' settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' Must be set before ShowNLS and ShowOptions, which build their paths from it.
        DataDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        ShowNLS()
        ShowOptions()
        ShowGeometry()
        ShowLogging()
        ShowMathAndStrings()
    End Sub

    Private Sub Title(text As String)
        Console.WriteLine()
        Console.WriteLine("== " & text)
    End Sub

    Private Sub ShowNLS()
        Title("NLS: Data/Languages/FrameworkExample_lan_<culture>.txt")
        Dim langDir As String = Path.Combine(DataDir, "Languages")
        Dim nls As New NLS("FrameworkExample", "en-US", langDir)
        ' One rc serves every lookup. Arguments are evaluated left to right, so wherever rc is
        ' printed it is read after the lookup on the same line.
        Dim rc As Integer
        Console.WriteLine("file {0}, {1} texts", nls.LangFileName, nls.TranslationsCount)
        Console.WriteLine("Main.Title        -> {0}", nls.GetNLString("Main.Title", rc))
        Console.WriteLine("Main.Files        -> {0} (rc {1})", nls.GetNLString("Main.Files", rc, "Sheet1", "4"), rc)
        Console.WriteLine("Main.Files, 1 arg -> {0} (rc {1})", nls.GetNLString("Main.Files", rc, "Sheet1"), rc)
        ' CR LF and tab are replaced by visible markers so that a multi-line text stays on one
        ' console line.
        Console.WriteLine("Main.Lines        -> {0}", nls.GetNLString("Main.Lines", rc).Replace(vbCrLf, "<CRLF>").Replace(vbTab, "<TAB>"))
        Console.WriteLine("Main.Quoted       -> {0}", nls.GetNLString("Main.Quoted", rc))
        Console.WriteLine("Main.Hidden       -> {0}", nls.GetNLString("Main.Hidden", rc))
        Console.WriteLine("Main.Missing      -> {0} (rc {1})", nls.GetNLString("Main.Missing", rc), rc)
        Console.WriteLine("GetNLInt Count    -> {0} (rc {1})", nls.GetNLInt("Main.Count", rc), rc)
        Console.WriteLine("GetNLInt NotANumber -> {0} (rc {1})", nls.GetNLInt("Main.NotANumber", rc), rc)
        Console.WriteLine("NLTranslate       -> {0}", nls.NLTranslate("Main", "Files", "Part2", "7"))
        Dim gb As New NLS("FrameworkExample", "en-GB", langDir)
        ' Language is printed to show which language this instance settled on after en-GB was
        ' requested.
        Console.WriteLine("en-GB asked: language {0}, Main.Title -> {1}", gb.Language, gb.GetNLString("Main.Title", rc))
        ' Changes the language of the existing instance; the NLTranslate on the next line runs on
        ' that instance.
        nls.Language = "de"
        Console.WriteLine("Language ""de"": language {0}, Main.Files -> {1}", nls.Language, nls.NLTranslate("Main", "Files", "Blatt1", "4"))
    End Sub

    Private Sub ShowOptions()
        Title("ProgramOptions: Data/Options (copied to a temporary folder)")
        ' A new GUID in "N" format (32 hex digits) gives each run its own folder. The files in
        ' Data/Options are therefore only read, and earlier runs never interfere.
        Dim work As String = Path.Combine(Path.GetTempPath(), "framework-example-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
        ' The folder is brand new, so File.Copy without overwrite cannot meet an existing file.
        For Each f As String In Directory.GetFiles(Path.Combine(DataDir, "Options"))
            File.Copy(f, Path.Combine(work, Path.GetFileName(f)))
        Next
        Dim kinds() As ProgramOptions.OptTypePrivate = {ProgramOptions.OptTypePrivate.OptTypeIni, ProgramOptions.OptTypePrivate.OptTypeXML, ProgramOptions.OptTypePrivate.OptTypeConf, ProgramOptions.OptTypePrivate.OptTypeReg}
        ' Eight hex digits of a GUID make the key unique per run; it is removed again after the
        ' loop.
        Dim regPath As String = "Software\VALRETIA\FrameworkExample-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        For Each kind As ProgramOptions.OptTypePrivate In kinds
            ' Only the registry kind gets a key path; the three file kinds share the work folder.
            Dim where As String = If(kind = ProgramOptions.OptTypePrivate.OptTypeReg, regPath, work)
            Dim opts As New ProgramOptions("FrameworkExample") With {.PrivatePath = where, .PrivateOptType = kind}
            Dim o As New ExampleOptions()
            opts.AddPrivateOption(o)
            Dim ok As Boolean = opts.InitializePrivate()
            ' An empty PrivateFileName is taken as the registry case (Nothing also compares equal
            ' to "" in VB), and the HKCU key built here is printed instead of a file name.
            Console.WriteLine("{0}: init {1} {2}", kind, ok, If(opts.PrivateFileName = "", "HKCU\" & where & "\FrameworkExample", Path.GetFileName(opts.PrivateFileName)))
            Console.WriteLine("  read:  {0}", o)
            ' Count grows by 10 and Items gets one more entry. If the read line shows Count=1, the
            ' object holds 11 when SaveUserChanges runs.
            o.Count += 10 : o.Items.Add("added")
            opts.SaveUserChanges()
            ' A second ProgramOptions with a fresh ExampleOptions reads the store again. The "read
            ' back" line therefore shows what was written, not the object that was just changed.
            Dim again As New ProgramOptions("FrameworkExample") With {.PrivatePath = where, .PrivateOptType = kind}
            Dim back As New ExampleOptions()
            again.AddPrivateOption(back)
            again.InitializePrivate()
            Console.WriteLine("  saved, read back: {0}", back)
        Next
        ' The False argument means no exception is raised if the key does not exist.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(regPath, False)
        Dim glob As New ProgramOptions("FrameworkExample") With {.GlobalOptType = ProgramOptions.OptTypeGlobal.OptTypeIni, .GlobalFileName = Path.Combine(work, "Global.INI")}
        Dim company As New CompanyOptions()
        glob.AddGlobalOption(company)
        ' InitializeGlobal is evaluated before the two company properties in the argument list, so
        ' they are printed after the load.
        Console.WriteLine("Global Ini: init {0}, company '{1}', material '{2}'", glob.InitializeGlobal(False), company.CompanyName, company.Material)
        ' Recursive delete, removing the copies and everything the stores wrote; it comes after
        ' the last use of the folder.
        Directory.Delete(work, True)
    End Sub

    Private Sub ShowGeometry()
        Title("Geometry")
        ' b - a is (3,4), a 3-4-5 triangle, so distance and length both describe a segment of
        ' length 5. The angle of (3,4) against the x axis is about 0.927 rad.
        Dim a As New Point2D(1, 1), b As New Point2D(4, 5)
        Console.WriteLine("Point2D a{0} b{1}: distance {2}, b-a length {3}, angle a->b {4} rad", a.ToStringFormat(F), b.ToStringFormat(F), a.DistanceBetweenPoints(b).ToString(F), (b - a).Length().ToString(F), a.LineAngle(b).ToString(F))
        Console.WriteLine("  dot a*b {0}, (b-a) normalized {1}, rotated 90deg {2}", (a * b).ToString(F), (b - a).Normalize().ToStringFormat(F), (b - a).RotatePoint(System.Math.PI / 2).ToStringFormat(F))
        ' (0,5) and (5,0) lie on opposite sides of the line through a and b.
        Console.WriteLine("  (0,5) is {0} of a->b, (5,0) is {1}", a.PointPositonToVectorPoint(New Point2D(0, 5), b), a.PointPositonToVectorPoint(New Point2D(5, 0), b))
        ' The two lines are the diagonals of the square (0,0)-(4,4) and cross geometrically at
        ' (2,2). The point (0,2) lies 2/√2 ≈ 1.414 from the first line, with its foot at (1,1).
        Dim l1 As New Line2D(New Point2D(0, 0), New Point2D(4, 4)), l2 As New Line2D(New Point2D(0, 4), New Point2D(4, 0))
        Dim cross As Point2D = Nothing
        l1.PointOfIntersectionLineLine(l2, cross)
        Console.WriteLine("Line2D (0,0)-(4,4) x (0,4)-(4,0): intersection {0}; distance of (0,2) from the first {1}; foot {2}", cross.ToStringFormat(F), l1.DistanceFromPoint(New Point2D(0, 2)).ToString(F), l1.PointOnLineNearestPoint(New Point2D(0, 2)).ToStringFormat(F))
        ' (0,1)-(4,5) has the same direction (4,4) as the first line, shifted up by one unit.
        Console.WriteLine("  parallel to (0,1)-(4,5): {0}", l1.IsParallelTo(New Line2D(New Point2D(0, 1), New Point2D(4, 5))))
        Dim c As New Circle2D(New Point2D(2, 2), 1.5)
        ' Centre (2,2), radius 1.5: (2,3) is 1 away, (3.5,2) is exactly 1.5 away on the circle
        ' itself, and (4,4) is about 2.83 away, outside.
        Console.WriteLine("Circle2D {0}: (2,3) {1}, (3.5,2) {2}, (4,4) {3}", c.ToStringFormat(F), c.PointIsInside(New Point2D(2, 3)), c.PointIsInside(New Point2D(3.5, 2)), c.PointIsInside(New Point2D(4, 4)))
        Dim area As New Area2D()
        ' a, b and (-2,3) span x from -2 to 4 and y from 1 to 5; the geometric intersection (2,2)
        ' lies within that range.
        For Each p As Point2D In {a, b, New Point2D(-2, 3), cross}
            area.AddPoint(p)
        Next
        Dim other As New Area2D(3, 4, 6, 8)
        Console.WriteLine("Area2D of a, b, (-2,3), intersection: {0}, {1} x {2} = {3}; (0,4) inside {4}; overlaps {5}: {6}", area.ToStringFormat(F), area.Width.ToString(F), area.Height.ToString(F), area.Area.ToString(F), area.IsPointInside(0, 4), other.ToStringFormat(F), area.AreaIntersects(other))
        Dim rot As New Matrix2D(System.Math.PI / 2), move As New Matrix2D(10.0, 20.0)
        ' Multiplication is left-associative, so b * rot * move is (b * rot) * move: the rotation
        ' acts first, then the move.
        Console.WriteLine("Matrix2D: b rotated 90deg {0}, then moved (10,20) {1}", (b * rot).ToStringFormat(F), (b * rot * move).ToStringFormat(F))
        ' Multiplying a point by m and then by m.Invert() mathematically returns the point, and m
        ' * m.Invert() gives the identity, so both printed lines check Invert.
        Dim m As Matrix3D = New Matrix3D(Matrix3D.Matrix3DRotationAxis.ZAxis, System.Math.PI / 2) * New Matrix3D(1.0, 2.0, 3.0)
        Dim p3 As New Point3D(1, 0, 0)
        Console.WriteLine("Matrix3D rotZ 90deg then move (1,2,3): (1,0,0) -> {0}; inverse maps it back to {1}", (p3 * m).ToStringFormat(F), ((p3 * m) * m.Invert()).ToStringFormat(F))
        Console.WriteLine("  M * M^-1 = identity: {0}", (m * m.Invert()).ToStringFormat(F, False))
        Dim u As New Point3D(1, 0, 0), v As New Point3D(0, 1, 0)
        ' (1,0,0) x (0,1,0) is (0,0,1), and (1,2,2) has length sqrt(1+4+4) = 3.
        Console.WriteLine("Point3D (1,0,0) x (0,1,0) = {0}; (1,2,2) length {1}", u.Cross(v).ToStringFormat(F), New Point3D(1, 2, 2).Length().ToString(F))
        Dim ln As New Line3D(New Point3D(0, 0, 0), New Point3D(0, 0, 10))
        ' The line is the z axis. (3,4,5) lies sqrt(9+16) = 5 from it, and (0,0,7) lies on it
        ' within the segment from z 0 to 10.
        Console.WriteLine("Line3D z axis: distance of (3,4,5) {0}; (0,0,7) on it {1}", ln.DistanceFromPoint(New Point3D(3, 4, 5)).ToString(F), ln.IsPointOnLine(New Point3D(0, 0, 7)))
        ' All three points have z = 2, so the plane is z = 2. (5,5,7) lies 5 from it, and the z
        ' axis meets it at (0,0,2).
        Dim pl As New Plane3D(New Point3D(0, 0, 2), New Point3D(1, 0, 2), New Point3D(0, 1, 2))
        Console.WriteLine("Plane3D through (0,0,2),(1,0,2),(0,1,2): {0}; distance of (5,5,7) {1}; meets the z axis at {2}", pl.ToString(), pl.Distance(New Point3D(5, 5, 7)).ToString(F), pl.LineIntersect(ln).ToStringFormat(F))
    End Sub

    Private Sub ShowLogging()
        Title("Logging (text file) and log4net with VALRETIAIndentConverter")
        Dim logFile As String = Path.Combine(Path.GetTempPath(), "framework-example-" & Guid.NewGuid().ToString("N") & ".log")
        ' LoggingLevelMax 2 decides which of the WriteLog levels below appear in the file.
        Dim log As New Logging(Logging.LogMethod.LogToTextfile) With {.LoggingFilename = logFile, .LoggingLevelMax = 2, .ShowIndents = True}
        log.StartLog("Framework example")
        log.WriteLog("Main", 1, "level 1 is written")
        log.WriteLog("Main", 3, "level 3 is above the maximum 2 and left out")
        log.IndentLog("Geometry", 2)
        log.WriteLog("inside Geometry, indent " & log.LoggingIndent)
        log.UnindentLog()
        log.WriteLog("back in " & log.LoggingModule)
        ' The pattern replaces a leading H:mm:ss or HH:mm:ss, with an optional AM or PM, so the
        ' printed lines are the same on every run.
        For Each line As String In File.ReadAllLines(logFile)
            ' The time of day at the start of each line varies: shown as hh:mm:ss.
            Console.WriteLine("  file| " & System.Text.RegularExpressions.Regex.Replace(line, "^\d{1,2}:\d{2}:\d{2}( [AP]M)?", "hh:mm:ss"))
        Next
        Console.WriteLine("KillLog: {0}", log.KillLog())

        ' log4net is configured here, before the first GetLogger and Info calls below.
        LoggingHelper.LoadEmbeddedConfig("FrameworkExample", "log4net.config", System.Reflection.Assembly.GetExecutingAssembly())
        Dim l4n As log4net.ILog = log4net.LogManager.GetLogger("Example")
        l4n.Info("Start")
        ' Indent and IndentChar are set through the class name, so they are Shared and apply to
        ' every message logged after the assignment, not to one logger only.
        VALRETIAIndentConverter.Indent = 2
        l4n.Info("step with indent 2")
        VALRETIAIndentConverter.Indent = 4 : VALRETIAIndentConverter.IndentChar = "."c
        l4n.Debug("step with indent 4 of '.'")
        ' Set back to 0 so the final message has no indent.
        VALRETIAIndentConverter.Indent = 0
        l4n.Info("End")
    End Sub

    Private Sub ShowMathAndStrings()
        Title("MathExt and StringExtensions")
        ' 10.005 exceeds the upper bound 10 by 0.005, inside the tolerance 0.01, while 10.02
        ' exceeds it by 0.02. 1 and 1.0000001 differ by 1e-7, which is below 1e-6.
        Console.WriteLine("IsInIntervall(10.005, 0, 10, 0.01) {0}; (10.02, 0, 10, 0.01) {1}; EqualWithTolerance(1, 1.0000001, 1e-6) {2}",
                          MathExt.IsInIntervall(10.005, 0, 10, 0.01), MathExt.IsInIntervall(10.02, 0, 10, 0.01), MathExt.EqualWithTolerance(1, 1.0000001, 0.000001))
        ' The text holds two [..] tokens (P-100, Assy-7) and two %..% tokens (DWG, PRJ).
        Dim s As String = "Part [P-100] in [Assy-7], drawing %DWG% of %PRJ%"
        ' start is passed to FirstMarkedToken and printed after it, showing the position the call
        ' left in it.
        Dim start As Integer = 0
        Dim first As String = s.FirstMarkedToken(start, "[", "]")
        Console.WriteLine("text: {0}", s)
        Console.WriteLine("FirstMarkedToken [..] -> {0} (next start {1}); MarkedTokens [..] -> {2}; MarkedTokens %..% -> {3}", first, start, String.Join(" | ", s.MarkedTokens("[", "]")), String.Join(" | ", s.MarkedTokens("%")))
        Console.WriteLine("ReplaceAllTokens DWG -> {0}", s.ReplaceAllTokens("DWG", "D-4711", "%", "%"))
        Console.WriteLine("ReplaceAllTokens1 Assy-7 -> {0}", s.ReplaceAllTokens1("Assy-7", "Assembly 7", "[", "]"))
    End Sub
End Module
