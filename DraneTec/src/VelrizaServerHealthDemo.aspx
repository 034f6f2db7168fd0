<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraneTec.VelrizaServerHealthDemo" %>
<%@ Register TagPrefix="qn" Namespace="QualeNex" Assembly="QualeNex" %>
<html>
<head><title>Server health</title></head>
<body>
<form id="Form1" runat="server">
<h1>Server health</h1>
<qn:VelrizaServerHealth id="VelrizaServerHealth1" runat="server">
<GenCounters>
<qn:HealthCounter IsHeader="True" HeaderText="General" />
<qn:HealthCounter CategoryName="Processor" CounterName="% Processor Time" InstanceName="_Total" ShowGraph="True" MaxValue="100" YellowValue="50" RedValue="90" NumbersFormat="{0:0.00}%" />
<qn:HealthCounter CategoryName="Memory" CounterName="Available MBytes" InstanceName="" ShowGraph="True" MaxValue="100" YellowValue="64" RedValue="10" NumbersFormat="{0:0.00} MBytes" />
<qn:HealthCounter CategoryName="LogicalDisk" CounterName="% Free Space" InstanceName="" ShowGraph="True" MaxValue="100" YellowValue="50" RedValue="10" NumbersFormat="{0:0.0}%" />
<qn:HealthCounter CategoryName="PhysicalDisk" CounterName="% Disk Read Time" InstanceName="" ShowGraph="True" MaxValue="100" YellowValue="200" RedValue="200" NumbersFormat="{0:0.0}%" />
<qn:HealthCounter CategoryName="PhysicalDisk" CounterName="% Disk Write Time" InstanceName="" ShowGraph="True" MaxValue="100" YellowValue="200" RedValue="200" NumbersFormat="{0:0.0}%" />
<qn:HealthCounter CategoryName="Network Interface" CounterName="Bytes Total/sec" InstanceName="" NumbersFormat="{0:0} Bytes/sec" />
</GenCounters>
<WebCounters>
<qn:HealthCounter IsHeader="True" HeaderText="ASP.NET" />
<qn:HealthCounter CategoryName="ASP.NET Applications" CounterName="Requests/Sec" InstanceName="__Total__" NumbersFormat="{0:0.##}" />
<qn:HealthCounter CategoryName="ASP.NET" CounterName="Requests Queued" InstanceName="" NumbersFormat="{0:0}" />
<qn:HealthCounter CategoryName="ASP.NET Applications" CounterName="Errors Total" InstanceName="__Total__" NumbersFormat="{0:0.##}" />
<qn:HealthCounter CategoryName="ASP.NET" CounterName="Application Restarts" InstanceName="" NumbersFormat="{0:0}" />
</WebCounters>
<SqlCounters>
<qn:HealthCounter IsHeader="True" HeaderText="SQL Server" />
<qn:HealthCounter CategoryName="SQLServer:Memory Manager" CounterName="Total Server Memory (KB)" InstanceName="" NumbersFormat="{0:0} KB" />
<qn:HealthCounter CategoryName="SQLServer:Buffer Manager" CounterName="Buffer cache hit ratio" InstanceName="" ShowGraph="True" MaxValue="100" YellowValue="90" RedValue="70" NumbersFormat="{0:0.0}%" />
<qn:HealthCounter CategoryName="SQLServer:SQL Statistics" CounterName="Batch Requests/sec" InstanceName="" NumbersFormat="{0:0.##}" />
<qn:HealthCounter CategoryName="SQLServer:Locks" CounterName="Average Wait Time (ms)" InstanceName="" NumbersFormat="{0:0.###} ms" />
</SqlCounters>
</qn:VelrizaServerHealth>
<p><a href="_default.aspx">All demos</a></p>
</form>
</body>
</html>
