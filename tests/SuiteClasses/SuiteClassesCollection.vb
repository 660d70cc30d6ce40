Imports Xunit

Namespace SuiteClasses

' SharedData and LSEmail keep their state in files under the app data folder that other tests' runs read too,
' so these tests run alone.
<CollectionDefinition("SuiteClasses", DisableParallelization:=True)>
Public Class SuiteClassesCollection
End Class

End Namespace
