Imports NUnit.Framework
<TestFixture()> Public Class RegistryUtilTest

End Class
