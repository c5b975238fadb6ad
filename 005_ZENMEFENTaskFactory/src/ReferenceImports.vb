Imports runt = Microsoft.SqlServer.Dts.Runtime
Imports pip = Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports pit = Microsoft.SqlServer.Dts.Pipeline
Imports pil = Microsoft.SqlServer.Dts.Localization
Imports pic = Microsoft.SqlServer.Dts.Pipeline.ConnectionMan
Imports pid = Microsoft.SqlServer.Dts.Pipeline.Design
Imports pitt = ZENMEFEN.TaskFactory
