''' <summary>
''' The tests' own model files, copied to a fresh folder for each test.
''' </summary>
Friend Module Data
    ''' <summary>Copies data/name to a new temporary folder and returns its path.</summary>
    Function Copy(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "th2d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim target = Path.Combine(dir, name)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), target)
        Return target
    End Function
End Module
