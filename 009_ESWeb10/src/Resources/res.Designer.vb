' res.Designer.vb: the strongly typed class of res.resx (one read-only property per string key).
' Keep the two files in step: add a key to res.resx and a property here.

Option Strict On
Option Explicit On

Namespace Resources

    ''' <summary>
    ''' Strongly typed access to the strings in res.resx. A class with Shared members, so callers can
    ''' write Resources.res.S00023, or a bare S00023 after Imports Resources.res.
    ''' </summary>
    Public Class res

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>The cached ResourceManager for the embedded resource "Resources.res".</summary>
        Public Shared ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources.res", GetType(res).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>Overrides the current thread's UI culture for lookups through this class.</summary>
        Public Shared Property Culture As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public Shared ReadOnly Property S00001() As String
            Get
                Return ResourceManager.GetString("S00001", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00002() As String
            Get
                Return ResourceManager.GetString("S00002", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00003() As String
            Get
                Return ResourceManager.GetString("S00003", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00009() As String
            Get
                Return ResourceManager.GetString("S00009", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00012() As String
            Get
                Return ResourceManager.GetString("S00012", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00017() As String
            Get
                Return ResourceManager.GetString("S00017", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00020() As String
            Get
                Return ResourceManager.GetString("S00020", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00022() As String
            Get
                Return ResourceManager.GetString("S00022", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00023() As String
            Get
                Return ResourceManager.GetString("S00023", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00026() As String
            Get
                Return ResourceManager.GetString("S00026", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00030() As String
            Get
                Return ResourceManager.GetString("S00030", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00031() As String
            Get
                Return ResourceManager.GetString("S00031", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00032() As String
            Get
                Return ResourceManager.GetString("S00032", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00033() As String
            Get
                Return ResourceManager.GetString("S00033", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00034() As String
            Get
                Return ResourceManager.GetString("S00034", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00037() As String
            Get
                Return ResourceManager.GetString("S00037", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00041() As String
            Get
                Return ResourceManager.GetString("S00041", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00044() As String
            Get
                Return ResourceManager.GetString("S00044", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00046() As String
            Get
                Return ResourceManager.GetString("S00046", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00047() As String
            Get
                Return ResourceManager.GetString("S00047", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00048() As String
            Get
                Return ResourceManager.GetString("S00048", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00050() As String
            Get
                Return ResourceManager.GetString("S00050", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00051() As String
            Get
                Return ResourceManager.GetString("S00051", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00052() As String
            Get
                Return ResourceManager.GetString("S00052", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00059() As String
            Get
                Return ResourceManager.GetString("S00059", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00060() As String
            Get
                Return ResourceManager.GetString("S00060", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00061() As String
            Get
                Return ResourceManager.GetString("S00061", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00062() As String
            Get
                Return ResourceManager.GetString("S00062", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00063() As String
            Get
                Return ResourceManager.GetString("S00063", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00064() As String
            Get
                Return ResourceManager.GetString("S00064", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00065() As String
            Get
                Return ResourceManager.GetString("S00065", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00066() As String
            Get
                Return ResourceManager.GetString("S00066", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00067() As String
            Get
                Return ResourceManager.GetString("S00067", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00070() As String
            Get
                Return ResourceManager.GetString("S00070", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00073() As String
            Get
                Return ResourceManager.GetString("S00073", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00086() As String
            Get
                Return ResourceManager.GetString("S00086", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00087() As String
            Get
                Return ResourceManager.GetString("S00087", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00089() As String
            Get
                Return ResourceManager.GetString("S00089", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00090() As String
            Get
                Return ResourceManager.GetString("S00090", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00091() As String
            Get
                Return ResourceManager.GetString("S00091", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00092() As String
            Get
                Return ResourceManager.GetString("S00092", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00093() As String
            Get
                Return ResourceManager.GetString("S00093", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00094() As String
            Get
                Return ResourceManager.GetString("S00094", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00098() As String
            Get
                Return ResourceManager.GetString("S00098", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00107() As String
            Get
                Return ResourceManager.GetString("S00107", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00108() As String
            Get
                Return ResourceManager.GetString("S00108", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00109() As String
            Get
                Return ResourceManager.GetString("S00109", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00122() As String
            Get
                Return ResourceManager.GetString("S00122", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00146() As String
            Get
                Return ResourceManager.GetString("S00146", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00147() As String
            Get
                Return ResourceManager.GetString("S00147", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00148() As String
            Get
                Return ResourceManager.GetString("S00148", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00149() As String
            Get
                Return ResourceManager.GetString("S00149", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00183() As String
            Get
                Return ResourceManager.GetString("S00183", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00184() As String
            Get
                Return ResourceManager.GetString("S00184", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00185() As String
            Get
                Return ResourceManager.GetString("S00185", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00188() As String
            Get
                Return ResourceManager.GetString("S00188", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00189() As String
            Get
                Return ResourceManager.GetString("S00189", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00190() As String
            Get
                Return ResourceManager.GetString("S00190", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00191() As String
            Get
                Return ResourceManager.GetString("S00191", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00192() As String
            Get
                Return ResourceManager.GetString("S00192", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00193() As String
            Get
                Return ResourceManager.GetString("S00193", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00194() As String
            Get
                Return ResourceManager.GetString("S00194", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00210() As String
            Get
                Return ResourceManager.GetString("S00210", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00211() As String
            Get
                Return ResourceManager.GetString("S00211", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00213() As String
            Get
                Return ResourceManager.GetString("S00213", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00216() As String
            Get
                Return ResourceManager.GetString("S00216", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00233() As String
            Get
                Return ResourceManager.GetString("S00233", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00248() As String
            Get
                Return ResourceManager.GetString("S00248", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00249() As String
            Get
                Return ResourceManager.GetString("S00249", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00250() As String
            Get
                Return ResourceManager.GetString("S00250", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00251() As String
            Get
                Return ResourceManager.GetString("S00251", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00252() As String
            Get
                Return ResourceManager.GetString("S00252", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00254() As String
            Get
                Return ResourceManager.GetString("S00254", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00255() As String
            Get
                Return ResourceManager.GetString("S00255", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00256() As String
            Get
                Return ResourceManager.GetString("S00256", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00257() As String
            Get
                Return ResourceManager.GetString("S00257", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00258() As String
            Get
                Return ResourceManager.GetString("S00258", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00259() As String
            Get
                Return ResourceManager.GetString("S00259", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00260() As String
            Get
                Return ResourceManager.GetString("S00260", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00261() As String
            Get
                Return ResourceManager.GetString("S00261", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00262() As String
            Get
                Return ResourceManager.GetString("S00262", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00263() As String
            Get
                Return ResourceManager.GetString("S00263", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00264() As String
            Get
                Return ResourceManager.GetString("S00264", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00265() As String
            Get
                Return ResourceManager.GetString("S00265", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00266() As String
            Get
                Return ResourceManager.GetString("S00266", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00269() As String
            Get
                Return ResourceManager.GetString("S00269", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00270() As String
            Get
                Return ResourceManager.GetString("S00270", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00272() As String
            Get
                Return ResourceManager.GetString("S00272", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00273() As String
            Get
                Return ResourceManager.GetString("S00273", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00274() As String
            Get
                Return ResourceManager.GetString("S00274", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00278() As String
            Get
                Return ResourceManager.GetString("S00278", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00285() As String
            Get
                Return ResourceManager.GetString("S00285", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00286() As String
            Get
                Return ResourceManager.GetString("S00286", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00287() As String
            Get
                Return ResourceManager.GetString("S00287", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00288() As String
            Get
                Return ResourceManager.GetString("S00288", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00289() As String
            Get
                Return ResourceManager.GetString("S00289", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00290() As String
            Get
                Return ResourceManager.GetString("S00290", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00294() As String
            Get
                Return ResourceManager.GetString("S00294", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00295() As String
            Get
                Return ResourceManager.GetString("S00295", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00297() As String
            Get
                Return ResourceManager.GetString("S00297", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00298() As String
            Get
                Return ResourceManager.GetString("S00298", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00299() As String
            Get
                Return ResourceManager.GetString("S00299", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00300() As String
            Get
                Return ResourceManager.GetString("S00300", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00301() As String
            Get
                Return ResourceManager.GetString("S00301", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00303() As String
            Get
                Return ResourceManager.GetString("S00303", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00304() As String
            Get
                Return ResourceManager.GetString("S00304", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00305() As String
            Get
                Return ResourceManager.GetString("S00305", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00306() As String
            Get
                Return ResourceManager.GetString("S00306", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00307() As String
            Get
                Return ResourceManager.GetString("S00307", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00308() As String
            Get
                Return ResourceManager.GetString("S00308", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00309() As String
            Get
                Return ResourceManager.GetString("S00309", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00311() As String
            Get
                Return ResourceManager.GetString("S00311", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00316() As String
            Get
                Return ResourceManager.GetString("S00316", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00317() As String
            Get
                Return ResourceManager.GetString("S00317", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00319() As String
            Get
                Return ResourceManager.GetString("S00319", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00320() As String
            Get
                Return ResourceManager.GetString("S00320", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00321() As String
            Get
                Return ResourceManager.GetString("S00321", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00322() As String
            Get
                Return ResourceManager.GetString("S00322", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00323() As String
            Get
                Return ResourceManager.GetString("S00323", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00324() As String
            Get
                Return ResourceManager.GetString("S00324", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00325() As String
            Get
                Return ResourceManager.GetString("S00325", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00326() As String
            Get
                Return ResourceManager.GetString("S00326", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00327() As String
            Get
                Return ResourceManager.GetString("S00327", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00328() As String
            Get
                Return ResourceManager.GetString("S00328", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00329() As String
            Get
                Return ResourceManager.GetString("S00329", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00330() As String
            Get
                Return ResourceManager.GetString("S00330", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00331() As String
            Get
                Return ResourceManager.GetString("S00331", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00332() As String
            Get
                Return ResourceManager.GetString("S00332", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00333() As String
            Get
                Return ResourceManager.GetString("S00333", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00334() As String
            Get
                Return ResourceManager.GetString("S00334", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00335() As String
            Get
                Return ResourceManager.GetString("S00335", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00336() As String
            Get
                Return ResourceManager.GetString("S00336", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00337() As String
            Get
                Return ResourceManager.GetString("S00337", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00338() As String
            Get
                Return ResourceManager.GetString("S00338", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00339() As String
            Get
                Return ResourceManager.GetString("S00339", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00340() As String
            Get
                Return ResourceManager.GetString("S00340", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00341() As String
            Get
                Return ResourceManager.GetString("S00341", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00342() As String
            Get
                Return ResourceManager.GetString("S00342", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00343() As String
            Get
                Return ResourceManager.GetString("S00343", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00344() As String
            Get
                Return ResourceManager.GetString("S00344", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00348() As String
            Get
                Return ResourceManager.GetString("S00348", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00353() As String
            Get
                Return ResourceManager.GetString("S00353", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00354() As String
            Get
                Return ResourceManager.GetString("S00354", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00355() As String
            Get
                Return ResourceManager.GetString("S00355", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00356() As String
            Get
                Return ResourceManager.GetString("S00356", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00357() As String
            Get
                Return ResourceManager.GetString("S00357", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00360() As String
            Get
                Return ResourceManager.GetString("S00360", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00363() As String
            Get
                Return ResourceManager.GetString("S00363", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00402() As String
            Get
                Return ResourceManager.GetString("S00402", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00414() As String
            Get
                Return ResourceManager.GetString("S00414", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00415() As String
            Get
                Return ResourceManager.GetString("S00415", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00416() As String
            Get
                Return ResourceManager.GetString("S00416", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00417() As String
            Get
                Return ResourceManager.GetString("S00417", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00418() As String
            Get
                Return ResourceManager.GetString("S00418", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00419() As String
            Get
                Return ResourceManager.GetString("S00419", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00424() As String
            Get
                Return ResourceManager.GetString("S00424", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00426() As String
            Get
                Return ResourceManager.GetString("S00426", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00433() As String
            Get
                Return ResourceManager.GetString("S00433", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00437() As String
            Get
                Return ResourceManager.GetString("S00437", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00456() As String
            Get
                Return ResourceManager.GetString("S00456", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00469() As String
            Get
                Return ResourceManager.GetString("S00469", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00470() As String
            Get
                Return ResourceManager.GetString("S00470", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00471() As String
            Get
                Return ResourceManager.GetString("S00471", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00472() As String
            Get
                Return ResourceManager.GetString("S00472", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00478() As String
            Get
                Return ResourceManager.GetString("S00478", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00479() As String
            Get
                Return ResourceManager.GetString("S00479", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00480() As String
            Get
                Return ResourceManager.GetString("S00480", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00481() As String
            Get
                Return ResourceManager.GetString("S00481", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00484() As String
            Get
                Return ResourceManager.GetString("S00484", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00485() As String
            Get
                Return ResourceManager.GetString("S00485", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00486() As String
            Get
                Return ResourceManager.GetString("S00486", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00488() As String
            Get
                Return ResourceManager.GetString("S00488", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00489() As String
            Get
                Return ResourceManager.GetString("S00489", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00491() As String
            Get
                Return ResourceManager.GetString("S00491", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00492() As String
            Get
                Return ResourceManager.GetString("S00492", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00501() As String
            Get
                Return ResourceManager.GetString("S00501", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00502() As String
            Get
                Return ResourceManager.GetString("S00502", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00504() As String
            Get
                Return ResourceManager.GetString("S00504", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00505() As String
            Get
                Return ResourceManager.GetString("S00505", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00506() As String
            Get
                Return ResourceManager.GetString("S00506", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00508() As String
            Get
                Return ResourceManager.GetString("S00508", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00512() As String
            Get
                Return ResourceManager.GetString("S00512", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00543() As String
            Get
                Return ResourceManager.GetString("S00543", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00544() As String
            Get
                Return ResourceManager.GetString("S00544", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00545() As String
            Get
                Return ResourceManager.GetString("S00545", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00546() As String
            Get
                Return ResourceManager.GetString("S00546", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00547() As String
            Get
                Return ResourceManager.GetString("S00547", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00548() As String
            Get
                Return ResourceManager.GetString("S00548", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00549() As String
            Get
                Return ResourceManager.GetString("S00549", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00550() As String
            Get
                Return ResourceManager.GetString("S00550", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00551() As String
            Get
                Return ResourceManager.GetString("S00551", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00552() As String
            Get
                Return ResourceManager.GetString("S00552", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00553() As String
            Get
                Return ResourceManager.GetString("S00553", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00554() As String
            Get
                Return ResourceManager.GetString("S00554", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00555() As String
            Get
                Return ResourceManager.GetString("S00555", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00556() As String
            Get
                Return ResourceManager.GetString("S00556", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00557() As String
            Get
                Return ResourceManager.GetString("S00557", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00560() As String
            Get
                Return ResourceManager.GetString("S00560", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00561() As String
            Get
                Return ResourceManager.GetString("S00561", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00562() As String
            Get
                Return ResourceManager.GetString("S00562", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00563() As String
            Get
                Return ResourceManager.GetString("S00563", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00564() As String
            Get
                Return ResourceManager.GetString("S00564", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00565() As String
            Get
                Return ResourceManager.GetString("S00565", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00566() As String
            Get
                Return ResourceManager.GetString("S00566", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00567() As String
            Get
                Return ResourceManager.GetString("S00567", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00568() As String
            Get
                Return ResourceManager.GetString("S00568", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00569() As String
            Get
                Return ResourceManager.GetString("S00569", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00570() As String
            Get
                Return ResourceManager.GetString("S00570", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00571() As String
            Get
                Return ResourceManager.GetString("S00571", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00572() As String
            Get
                Return ResourceManager.GetString("S00572", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00573() As String
            Get
                Return ResourceManager.GetString("S00573", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00574() As String
            Get
                Return ResourceManager.GetString("S00574", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00575() As String
            Get
                Return ResourceManager.GetString("S00575", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00576() As String
            Get
                Return ResourceManager.GetString("S00576", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00578() As String
            Get
                Return ResourceManager.GetString("S00578", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00580() As String
            Get
                Return ResourceManager.GetString("S00580", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00581() As String
            Get
                Return ResourceManager.GetString("S00581", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00589() As String
            Get
                Return ResourceManager.GetString("S00589", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00595() As String
            Get
                Return ResourceManager.GetString("S00595", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00599() As String
            Get
                Return ResourceManager.GetString("S00599", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00600() As String
            Get
                Return ResourceManager.GetString("S00600", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00601() As String
            Get
                Return ResourceManager.GetString("S00601", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00602() As String
            Get
                Return ResourceManager.GetString("S00602", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00603() As String
            Get
                Return ResourceManager.GetString("S00603", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00604() As String
            Get
                Return ResourceManager.GetString("S00604", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00605() As String
            Get
                Return ResourceManager.GetString("S00605", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00606() As String
            Get
                Return ResourceManager.GetString("S00606", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00609() As String
            Get
                Return ResourceManager.GetString("S00609", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00610() As String
            Get
                Return ResourceManager.GetString("S00610", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00611() As String
            Get
                Return ResourceManager.GetString("S00611", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00630() As String
            Get
                Return ResourceManager.GetString("S00630", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00631() As String
            Get
                Return ResourceManager.GetString("S00631", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00632() As String
            Get
                Return ResourceManager.GetString("S00632", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00636() As String
            Get
                Return ResourceManager.GetString("S00636", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00637() As String
            Get
                Return ResourceManager.GetString("S00637", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00638() As String
            Get
                Return ResourceManager.GetString("S00638", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00641() As String
            Get
                Return ResourceManager.GetString("S00641", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00643() As String
            Get
                Return ResourceManager.GetString("S00643", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00644() As String
            Get
                Return ResourceManager.GetString("S00644", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00651() As String
            Get
                Return ResourceManager.GetString("S00651", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00652() As String
            Get
                Return ResourceManager.GetString("S00652", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00662() As String
            Get
                Return ResourceManager.GetString("S00662", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00664() As String
            Get
                Return ResourceManager.GetString("S00664", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00667() As String
            Get
                Return ResourceManager.GetString("S00667", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00668() As String
            Get
                Return ResourceManager.GetString("S00668", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00669() As String
            Get
                Return ResourceManager.GetString("S00669", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00670() As String
            Get
                Return ResourceManager.GetString("S00670", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00672() As String
            Get
                Return ResourceManager.GetString("S00672", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00683() As String
            Get
                Return ResourceManager.GetString("S00683", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00684() As String
            Get
                Return ResourceManager.GetString("S00684", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00685() As String
            Get
                Return ResourceManager.GetString("S00685", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00686() As String
            Get
                Return ResourceManager.GetString("S00686", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00687() As String
            Get
                Return ResourceManager.GetString("S00687", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00690() As String
            Get
                Return ResourceManager.GetString("S00690", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00692() As String
            Get
                Return ResourceManager.GetString("S00692", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00693() As String
            Get
                Return ResourceManager.GetString("S00693", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00697() As String
            Get
                Return ResourceManager.GetString("S00697", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00698() As String
            Get
                Return ResourceManager.GetString("S00698", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00699() As String
            Get
                Return ResourceManager.GetString("S00699", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00700() As String
            Get
                Return ResourceManager.GetString("S00700", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00701() As String
            Get
                Return ResourceManager.GetString("S00701", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00702() As String
            Get
                Return ResourceManager.GetString("S00702", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00703() As String
            Get
                Return ResourceManager.GetString("S00703", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00704() As String
            Get
                Return ResourceManager.GetString("S00704", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00705() As String
            Get
                Return ResourceManager.GetString("S00705", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00706() As String
            Get
                Return ResourceManager.GetString("S00706", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00708() As String
            Get
                Return ResourceManager.GetString("S00708", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00709() As String
            Get
                Return ResourceManager.GetString("S00709", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00716() As String
            Get
                Return ResourceManager.GetString("S00716", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00717() As String
            Get
                Return ResourceManager.GetString("S00717", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00718() As String
            Get
                Return ResourceManager.GetString("S00718", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00719() As String
            Get
                Return ResourceManager.GetString("S00719", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00770() As String
            Get
                Return ResourceManager.GetString("S00770", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00771() As String
            Get
                Return ResourceManager.GetString("S00771", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00772() As String
            Get
                Return ResourceManager.GetString("S00772", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00800() As String
            Get
                Return ResourceManager.GetString("S00800", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00801() As String
            Get
                Return ResourceManager.GetString("S00801", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00802() As String
            Get
                Return ResourceManager.GetString("S00802", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00803() As String
            Get
                Return ResourceManager.GetString("S00803", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00804() As String
            Get
                Return ResourceManager.GetString("S00804", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00805() As String
            Get
                Return ResourceManager.GetString("S00805", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00806() As String
            Get
                Return ResourceManager.GetString("S00806", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00807() As String
            Get
                Return ResourceManager.GetString("S00807", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00808() As String
            Get
                Return ResourceManager.GetString("S00808", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00809() As String
            Get
                Return ResourceManager.GetString("S00809", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00810() As String
            Get
                Return ResourceManager.GetString("S00810", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S00811() As String
            Get
                Return ResourceManager.GetString("S00811", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01003() As String
            Get
                Return ResourceManager.GetString("S01003", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01006() As String
            Get
                Return ResourceManager.GetString("S01006", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01007() As String
            Get
                Return ResourceManager.GetString("S01007", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01009() As String
            Get
                Return ResourceManager.GetString("S01009", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01037() As String
            Get
                Return ResourceManager.GetString("S01037", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01038() As String
            Get
                Return ResourceManager.GetString("S01038", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01039() As String
            Get
                Return ResourceManager.GetString("S01039", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01040() As String
            Get
                Return ResourceManager.GetString("S01040", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01041() As String
            Get
                Return ResourceManager.GetString("S01041", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01044() As String
            Get
                Return ResourceManager.GetString("S01044", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01045() As String
            Get
                Return ResourceManager.GetString("S01045", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01048() As String
            Get
                Return ResourceManager.GetString("S01048", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01049() As String
            Get
                Return ResourceManager.GetString("S01049", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property S01050() As String
            Get
                Return ResourceManager.GetString("S01050", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
