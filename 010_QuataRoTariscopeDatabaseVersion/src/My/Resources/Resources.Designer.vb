Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  Une classe de ressource fortement typée destinée, entre autres, à la consultation des chaînes localisées.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.DatabaseVersion.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
        '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public ReadOnly Property custom_001_002() As String
            Get
                Return ResourceManager.GetString("custom_001_002", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_002_003() As String
            Get
                Return ResourceManager.GetString("custom_002_003", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_003_004() As String
            Get
                Return ResourceManager.GetString("custom_003_004", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_004_005() As String
            Get
                Return ResourceManager.GetString("custom_004_005", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_005_006() As String
            Get
                Return ResourceManager.GetString("custom_005_006", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_006_007() As String
            Get
                Return ResourceManager.GetString("custom_006_007", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_007_008() As String
            Get
                Return ResourceManager.GetString("custom_007_008", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_008_009() As String
            Get
                Return ResourceManager.GetString("custom_008_009", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_009_010() As String
            Get
                Return ResourceManager.GetString("custom_009_010", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_010_011() As String
            Get
                Return ResourceManager.GetString("custom_010_011", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_011_012() As String
            Get
                Return ResourceManager.GetString("custom_011_012", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_012_013() As String
            Get
                Return ResourceManager.GetString("custom_012_013", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_013_014() As String
            Get
                Return ResourceManager.GetString("custom_013_014", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_014_015() As String
            Get
                Return ResourceManager.GetString("custom_014_015", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_015_016() As String
            Get
                Return ResourceManager.GetString("custom_015_016", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_016_017() As String
            Get
                Return ResourceManager.GetString("custom_016_017", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_017_018() As String
            Get
                Return ResourceManager.GetString("custom_017_018", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_018_019() As String
            Get
                Return ResourceManager.GetString("custom_018_019", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_019_020() As String
            Get
                Return ResourceManager.GetString("custom_019_020", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_020_021() As String
            Get
                Return ResourceManager.GetString("custom_020_021", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_021_022() As String
            Get
                Return ResourceManager.GetString("custom_021_022", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_022_023() As String
            Get
                Return ResourceManager.GetString("custom_022_023", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_023_024() As String
            Get
                Return ResourceManager.GetString("custom_023_024", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_024_025() As String
            Get
                Return ResourceManager.GetString("custom_024_025", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_025_026() As String
            Get
                Return ResourceManager.GetString("custom_025_026", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_026_027() As String
            Get
                Return ResourceManager.GetString("custom_026_027", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_027_028() As String
            Get
                Return ResourceManager.GetString("custom_027_028", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_028_029() As String
            Get
                Return ResourceManager.GetString("custom_028_029", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_029_030() As String
            Get
                Return ResourceManager.GetString("custom_029_030", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_030_031() As String
            Get
                Return ResourceManager.GetString("custom_030_031", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_031_032() As String
            Get
                Return ResourceManager.GetString("custom_031_032", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_032_033() As String
            Get
                Return ResourceManager.GetString("custom_032_033", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_033_034() As String
            Get
                Return ResourceManager.GetString("custom_033_034", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_034_035() As String
            Get
                Return ResourceManager.GetString("custom_034_035", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_035_036() As String
            Get
                Return ResourceManager.GetString("custom_035_036", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_036_037() As String
            Get
                Return ResourceManager.GetString("custom_036_037", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_037_038() As String
            Get
                Return ResourceManager.GetString("custom_037_038", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_038_039() As String
            Get
                Return ResourceManager.GetString("custom_038_039", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_039_040() As String
            Get
                Return ResourceManager.GetString("custom_039_040", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_040_041() As String
            Get
                Return ResourceManager.GetString("custom_040_041", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_041_042() As String
            Get
                Return ResourceManager.GetString("custom_041_042", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_042_043() As String
            Get
                Return ResourceManager.GetString("custom_042_043", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_043_044() As String
            Get
                Return ResourceManager.GetString("custom_043_044", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_044_045() As String
            Get
                Return ResourceManager.GetString("custom_044_045", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_045_046() As String
            Get
                Return ResourceManager.GetString("custom_045_046", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_046_047() As String
            Get
                Return ResourceManager.GetString("custom_046_047", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_047_048() As String
            Get
                Return ResourceManager.GetString("custom_047_048", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_048_049() As String
            Get
                Return ResourceManager.GetString("custom_048_049", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_049_050() As String
            Get
                Return ResourceManager.GetString("custom_049_050", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_050_051() As String
            Get
                Return ResourceManager.GetString("custom_050_051", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_051_052() As String
            Get
                Return ResourceManager.GetString("custom_051_052", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_052_053() As String
            Get
                Return ResourceManager.GetString("custom_052_053", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_053_054() As String
            Get
                Return ResourceManager.GetString("custom_053_054", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_054_055() As String
            Get
                Return ResourceManager.GetString("custom_054_055", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_055_056() As String
            Get
                Return ResourceManager.GetString("custom_055_056", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_056_057() As String
            Get
                Return ResourceManager.GetString("custom_056_057", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_057_058() As String
            Get
                Return ResourceManager.GetString("custom_057_058", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_058_059() As String
            Get
                Return ResourceManager.GetString("custom_058_059", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_059_060() As String
            Get
                Return ResourceManager.GetString("custom_059_060", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_060_061() As String
            Get
                Return ResourceManager.GetString("custom_060_061", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_061_062() As String
            Get
                Return ResourceManager.GetString("custom_061_062", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_062_063() As String
            Get
                Return ResourceManager.GetString("custom_062_063", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_063_064() As String
            Get
                Return ResourceManager.GetString("custom_063_064", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_064_065() As String
            Get
                Return ResourceManager.GetString("custom_064_065", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_065_066() As String
            Get
                Return ResourceManager.GetString("custom_065_066", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_066_067() As String
            Get
                Return ResourceManager.GetString("custom_066_067", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_067_068() As String
            Get
                Return ResourceManager.GetString("custom_067_068", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_068_069() As String
            Get
                Return ResourceManager.GetString("custom_068_069", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_069_070() As String
            Get
                Return ResourceManager.GetString("custom_069_070", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_070_071() As String
            Get
                Return ResourceManager.GetString("custom_070_071", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_071_072() As String
            Get
                Return ResourceManager.GetString("custom_071_072", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_072_073() As String
            Get
                Return ResourceManager.GetString("custom_072_073", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_073_074() As String
            Get
                Return ResourceManager.GetString("custom_073_074", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_074_075() As String
            Get
                Return ResourceManager.GetString("custom_074_075", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_075_076() As String
            Get
                Return ResourceManager.GetString("custom_075_076", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_076_077() As String
            Get
                Return ResourceManager.GetString("custom_076_077", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_077_078() As String
            Get
                Return ResourceManager.GetString("custom_077_078", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_078_079() As String
            Get
                Return ResourceManager.GetString("custom_078_079", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_079_080() As String
            Get
                Return ResourceManager.GetString("custom_079_080", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_080_081() As String
            Get
                Return ResourceManager.GetString("custom_080_081", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_081_082() As String
            Get
                Return ResourceManager.GetString("custom_081_082", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_082_083() As String
            Get
                Return ResourceManager.GetString("custom_082_083", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_083_084() As String
            Get
                Return ResourceManager.GetString("custom_083_084", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_084_085() As String
            Get
                Return ResourceManager.GetString("custom_084_085", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_085_086() As String
            Get
                Return ResourceManager.GetString("custom_085_086", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_086_087() As String
            Get
                Return ResourceManager.GetString("custom_086_087", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_087_088() As String
            Get
                Return ResourceManager.GetString("custom_087_088", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_088_089() As String
            Get
                Return ResourceManager.GetString("custom_088_089", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_089_090() As String
            Get
                Return ResourceManager.GetString("custom_089_090", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_090_091() As String
            Get
                Return ResourceManager.GetString("custom_090_091", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_091_092() As String
            Get
                Return ResourceManager.GetString("custom_091_092", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_092_093() As String
            Get
                Return ResourceManager.GetString("custom_092_093", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_093_094() As String
            Get
                Return ResourceManager.GetString("custom_093_094", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_094_095() As String
            Get
                Return ResourceManager.GetString("custom_094_095", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_095_096() As String
            Get
                Return ResourceManager.GetString("custom_095_096", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_096_097() As String
            Get
                Return ResourceManager.GetString("custom_096_097", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_097_098() As String
            Get
                Return ResourceManager.GetString("custom_097_098", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_098_099() As String
            Get
                Return ResourceManager.GetString("custom_098_099", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_099_100() As String
            Get
                Return ResourceManager.GetString("custom_099_100", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_100_101() As String
            Get
                Return ResourceManager.GetString("custom_100_101", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_101_102() As String
            Get
                Return ResourceManager.GetString("custom_101_102", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_102_103() As String
            Get
                Return ResourceManager.GetString("custom_102_103", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_103_104() As String
            Get
                Return ResourceManager.GetString("custom_103_104", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_104_105() As String
            Get
                Return ResourceManager.GetString("custom_104_105", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_105_106() As String
            Get
                Return ResourceManager.GetString("custom_105_106", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_106_107() As String
            Get
                Return ResourceManager.GetString("custom_106_107", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_107_108() As String
            Get
                Return ResourceManager.GetString("custom_107_108", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_108_109() As String
            Get
                Return ResourceManager.GetString("custom_108_109", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_109_110() As String
            Get
                Return ResourceManager.GetString("custom_109_110", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_110_111() As String
            Get
                Return ResourceManager.GetString("custom_110_111", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_111_112() As String
            Get
                Return ResourceManager.GetString("custom_111_112", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_112_113() As String
            Get
                Return ResourceManager.GetString("custom_112_113", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_113_114() As String
            Get
                Return ResourceManager.GetString("custom_113_114", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_114_115() As String
            Get
                Return ResourceManager.GetString("custom_114_115", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_115_116() As String
            Get
                Return ResourceManager.GetString("custom_115_116", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_116_117() As String
            Get
                Return ResourceManager.GetString("custom_116_117", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_117_118() As String
            Get
                Return ResourceManager.GetString("custom_117_118", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_118_119() As String
            Get
                Return ResourceManager.GetString("custom_118_119", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_119_120() As String
            Get
                Return ResourceManager.GetString("custom_119_120", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_120_121() As String
            Get
                Return ResourceManager.GetString("custom_120_121", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_121_122() As String
            Get
                Return ResourceManager.GetString("custom_121_122", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_122_123() As String
            Get
                Return ResourceManager.GetString("custom_122_123", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_123_124() As String
            Get
                Return ResourceManager.GetString("custom_123_124", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_124_125() As String
            Get
                Return ResourceManager.GetString("custom_124_125", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_125_126() As String
            Get
                Return ResourceManager.GetString("custom_125_126", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_126_127() As String
            Get
                Return ResourceManager.GetString("custom_126_127", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_127_128() As String
            Get
                Return ResourceManager.GetString("custom_127_128", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_128_129() As String
            Get
                Return ResourceManager.GetString("custom_128_129", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_129_130() As String
            Get
                Return ResourceManager.GetString("custom_129_130", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_130_131() As String
            Get
                Return ResourceManager.GetString("custom_130_131", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_131_132() As String
            Get
                Return ResourceManager.GetString("custom_131_132", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_132_133() As String
            Get
                Return ResourceManager.GetString("custom_132_133", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_133_134() As String
            Get
                Return ResourceManager.GetString("custom_133_134", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_134_135() As String
            Get
                Return ResourceManager.GetString("custom_134_135", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_135_136() As String
            Get
                Return ResourceManager.GetString("custom_135_136", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_136_137() As String
            Get
                Return ResourceManager.GetString("custom_136_137", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_137_138() As String
            Get
                Return ResourceManager.GetString("custom_137_138", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_138_139() As String
            Get
                Return ResourceManager.GetString("custom_138_139", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_139_140() As String
            Get
                Return ResourceManager.GetString("custom_139_140", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_140_141() As String
            Get
                Return ResourceManager.GetString("custom_140_141", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_141_142() As String
            Get
                Return ResourceManager.GetString("custom_141_142", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_142_143() As String
            Get
                Return ResourceManager.GetString("custom_142_143", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_143_144() As String
            Get
                Return ResourceManager.GetString("custom_143_144", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_144_145() As String
            Get
                Return ResourceManager.GetString("custom_144_145", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_145_146() As String
            Get
                Return ResourceManager.GetString("custom_145_146", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_146_147() As String
            Get
                Return ResourceManager.GetString("custom_146_147", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_147_148() As String
            Get
                Return ResourceManager.GetString("custom_147_148", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_148_149() As String
            Get
                Return ResourceManager.GetString("custom_148_149", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_149_150() As String
            Get
                Return ResourceManager.GetString("custom_149_150", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_150_151() As String
            Get
                Return ResourceManager.GetString("custom_150_151", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_151_152() As String
            Get
                Return ResourceManager.GetString("custom_151_152", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_152_153() As String
            Get
                Return ResourceManager.GetString("custom_152_153", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_153_154() As String
            Get
                Return ResourceManager.GetString("custom_153_154", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_154_155() As String
            Get
                Return ResourceManager.GetString("custom_154_155", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_155_156() As String
            Get
                Return ResourceManager.GetString("custom_155_156", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_156_157() As String
            Get
                Return ResourceManager.GetString("custom_156_157", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_157_158() As String
            Get
                Return ResourceManager.GetString("custom_157_158", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_158_159() As String
            Get
                Return ResourceManager.GetString("custom_158_159", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_159_160() As String
            Get
                Return ResourceManager.GetString("custom_159_160", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_160_161() As String
            Get
                Return ResourceManager.GetString("custom_160_161", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_161_162() As String
            Get
                Return ResourceManager.GetString("custom_161_162", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_162_163() As String
            Get
                Return ResourceManager.GetString("custom_162_163", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_163_164() As String
            Get
                Return ResourceManager.GetString("custom_163_164", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_164_165() As String
            Get
                Return ResourceManager.GetString("custom_164_165", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_165_166() As String
            Get
                Return ResourceManager.GetString("custom_165_166", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_166_167() As String
            Get
                Return ResourceManager.GetString("custom_166_167", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_167_168() As String
            Get
                Return ResourceManager.GetString("custom_167_168", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_168_169() As String
            Get
                Return ResourceManager.GetString("custom_168_169", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_169_170() As String
            Get
                Return ResourceManager.GetString("custom_169_170", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_170_171() As String
            Get
                Return ResourceManager.GetString("custom_170_171", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_171_172() As String
            Get
                Return ResourceManager.GetString("custom_171_172", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_172_173() As String
            Get
                Return ResourceManager.GetString("custom_172_173", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_173_174() As String
            Get
                Return ResourceManager.GetString("custom_173_174", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_174_175() As String
            Get
                Return ResourceManager.GetString("custom_174_175", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_175_176() As String
            Get
                Return ResourceManager.GetString("custom_175_176", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_176_177() As String
            Get
                Return ResourceManager.GetString("custom_176_177", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_177_178() As String
            Get
                Return ResourceManager.GetString("custom_177_178", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_178_179() As String
            Get
                Return ResourceManager.GetString("custom_178_179", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_179_180() As String
            Get
                Return ResourceManager.GetString("custom_179_180", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_180_181() As String
            Get
                Return ResourceManager.GetString("custom_180_181", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_181_182() As String
            Get
                Return ResourceManager.GetString("custom_181_182", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_182_183() As String
            Get
                Return ResourceManager.GetString("custom_182_183", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_183_184() As String
            Get
                Return ResourceManager.GetString("custom_183_184", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_184_185() As String
            Get
                Return ResourceManager.GetString("custom_184_185", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_185_186() As String
            Get
                Return ResourceManager.GetString("custom_185_186", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_186_187() As String
            Get
                Return ResourceManager.GetString("custom_186_187", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_187_188() As String
            Get
                Return ResourceManager.GetString("custom_187_188", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_188_189() As String
            Get
                Return ResourceManager.GetString("custom_188_189", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_189_190() As String
            Get
                Return ResourceManager.GetString("custom_189_190", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_190_191() As String
            Get
                Return ResourceManager.GetString("custom_190_191", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_191_192() As String
            Get
                Return ResourceManager.GetString("custom_191_192", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_192_193() As String
            Get
                Return ResourceManager.GetString("custom_192_193", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_193_194() As String
            Get
                Return ResourceManager.GetString("custom_193_194", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_194_195() As String
            Get
                Return ResourceManager.GetString("custom_194_195", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_195_196() As String
            Get
                Return ResourceManager.GetString("custom_195_196", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_196_197() As String
            Get
                Return ResourceManager.GetString("custom_196_197", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_197_198() As String
            Get
                Return ResourceManager.GetString("custom_197_198", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_198_199() As String
            Get
                Return ResourceManager.GetString("custom_198_199", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_199_200() As String
            Get
                Return ResourceManager.GetString("custom_199_200", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_200_201() As String
            Get
                Return ResourceManager.GetString("custom_200_201", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_201_202() As String
            Get
                Return ResourceManager.GetString("custom_201_202", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_202_203() As String
            Get
                Return ResourceManager.GetString("custom_202_203", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_203_204() As String
            Get
                Return ResourceManager.GetString("custom_203_204", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_204_205() As String
            Get
                Return ResourceManager.GetString("custom_204_205", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_205_206() As String
            Get
                Return ResourceManager.GetString("custom_205_206", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_206_207() As String
            Get
                Return ResourceManager.GetString("custom_206_207", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_207_208() As String
            Get
                Return ResourceManager.GetString("custom_207_208", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_208_209() As String
            Get
                Return ResourceManager.GetString("custom_208_209", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_209_210() As String
            Get
                Return ResourceManager.GetString("custom_209_210", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_210_211() As String
            Get
                Return ResourceManager.GetString("custom_210_211", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_211_212() As String
            Get
                Return ResourceManager.GetString("custom_211_212", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_212_213() As String
            Get
                Return ResourceManager.GetString("custom_212_213", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_213_214() As String
            Get
                Return ResourceManager.GetString("custom_213_214", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_214_215() As String
            Get
                Return ResourceManager.GetString("custom_214_215", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_215_216() As String
            Get
                Return ResourceManager.GetString("custom_215_216", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_216_217() As String
            Get
                Return ResourceManager.GetString("custom_216_217", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_217_218() As String
            Get
                Return ResourceManager.GetString("custom_217_218", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_218_219() As String
            Get
                Return ResourceManager.GetString("custom_218_219", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_219_220() As String
            Get
                Return ResourceManager.GetString("custom_219_220", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_220_221() As String
            Get
                Return ResourceManager.GetString("custom_220_221", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_221_222() As String
            Get
                Return ResourceManager.GetString("custom_221_222", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_222_223() As String
            Get
                Return ResourceManager.GetString("custom_222_223", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_223_224() As String
            Get
                Return ResourceManager.GetString("custom_223_224", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_224_225() As String
            Get
                Return ResourceManager.GetString("custom_224_225", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_225_226() As String
            Get
                Return ResourceManager.GetString("custom_225_226", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_226_227() As String
            Get
                Return ResourceManager.GetString("custom_226_227", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_227_228() As String
            Get
                Return ResourceManager.GetString("custom_227_228", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_228_229() As String
            Get
                Return ResourceManager.GetString("custom_228_229", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_229_230() As String
            Get
                Return ResourceManager.GetString("custom_229_230", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_230_231() As String
            Get
                Return ResourceManager.GetString("custom_230_231", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_231_232() As String
            Get
                Return ResourceManager.GetString("custom_231_232", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_232_233() As String
            Get
                Return ResourceManager.GetString("custom_232_233", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_233_234() As String
            Get
                Return ResourceManager.GetString("custom_233_234", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_234_235() As String
            Get
                Return ResourceManager.GetString("custom_234_235", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_235_236() As String
            Get
                Return ResourceManager.GetString("custom_235_236", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property custom_236_237() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("custom_236_237", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property custom_237_238() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("custom_237_238", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
