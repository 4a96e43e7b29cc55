Imports System.IO
Imports System.Xml.Serialization
Imports JobManagerCSLib
Imports JobManagerCSLib.HostSystemUsage
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.ClientCommunication
Imports Xunit
Imports MinMaxAvg = VALSALOR.PlmJobManager.JobServer.ClientCommunication.HostInfo_cls.SystemLoad_cls.MinMaxAvg_cls
Imports SystemLoad = VALSALOR.PlmJobManager.JobServer.ClientCommunication.HostInfo_cls.SystemLoad_cls

''' <summary>
''' A job client's host snapshot: CPU and memory rated by the thresholds, its log line and its XML.
''' </summary>
Public Class HostInfoTests

    ''' <summary>
    ''' A host with 16000 MB RAM, 4000 MB free at the sample, running 10 minutes; the 1-minute
    ''' window has the given CPU and free-memory averages.
    ''' </summary>
    Private Shared Function HostGet(cpu1Min As Single, freeMB1Min As Single) As HostInfo_cls
        ' Only the 60-second window varies between calls; the other windows are fixed so the usage
        ' texts can be traced. For example, the 5-minute CPU average of 55.4 shows as 55%, and
        ' 8000 MB free out of 16000 shows as 50% used.
        Return New HostInfo_cls With {
            .HostName = "plmhost-01", .JobClientMode = HostInfo_cls.ClientMode.FinishAndPause,
            .DateTimeLocal = Now, .DateTimeUTC = Date.UtcNow, .JobClientInstanceNumber = 1,
            .ExecutingJobsCurrent = {New ExecutingJobInfo_cls With {.Name = "Job1"}, New ExecutingJobInfo_cls With {.Name = "Job2"}},
            .CpuCoreCountAll = 8, .RamSizeMB = 16000, .freeRamMB = 4000,
            .JobClientRuntimeDuration = TimeSpan.FromMinutes(10),
            .SystemLoadTotalLast10Seconds = New SystemLoad(New MinMaxAvg(5, 90, 50), New MinMaxAvg(3000, 4000, 3500)),
            .SystemLoadTotalLast60Seconds = New SystemLoad(New MinMaxAvg(5, 90, cpu1Min), New MinMaxAvg(1000, 9000, freeMB1Min)),
            .SystemLoadTotalLast5Minutes = New SystemLoad(New MinMaxAvg(5, 90, 55.4F), New MinMaxAvg(1000, 9000, 8000)),
            .SystemLoadTotalLast10Minutes = New SystemLoad(New MinMaxAvg(5, 90, 50), New MinMaxAvg(1000, 9000, 8000)),
            .SystemLoadTotalLast15Minutes = New SystemLoad(New MinMaxAvg(5, 90, 30), New MinMaxAvg(1000, 9000, 8000))}
    End Function

    <Fact>
    Public Sub HostInfo_RatesLoadWritesLogLineAndXml()
        Dim host = HostGet(42.5F, 5000)
        ' CPU is rated from the 1-minute average rounded to a whole percent: 42.5 shows as 42,
        ' which is below OK=70, so the result is OK.
        Dim cpu = host.CPUUtilizationResultGet(New HostCPUUtilizationSettings_cls With {.CpuUtilizationCheckOK = 70, .CpuUtilizationCheckERR = 90})
        Assert.Equal(HostCPUUtilizationResultEnum.OK, cpu.Status)
        Assert.Equal("42% Utilization, Result:OK:<70%", cpu.Message_Result)
        ' The 15-minute entry shows ~ because the client has run only 10 minutes;
        ' ResultGet_ThresholdBands runs a host for 20 minutes to fill it.
        Assert.Equal("42%(1m) 55%(5m)  ~%(15m)", cpu.Message_Usage)
        ' For memory the bands run the other way: OK means more free MB than MemoryUsageCheckOK
        ' (4096), and Danger means fewer than MemoryUsageCheckERR (1024).
        Dim mem = host.MemoryUsageResultGet(New HostMemoryUsageSettings_cls With {.MemoryUsageCheckOK = 4096, .MemoryUsageCheckERR = 1024})
        Assert.Equal(HostMemoryUsageResultEnum.OK, mem.Status)
        Assert.Equal("5000mb free memory, Result:OK:>4096mb", mem.Message_Result)
        ' Usage is the used share of 16000 MB. With 4000 MB free now, 12000 MB is used, which is
        ' 75%. A 1-minute average of 5000 MB free gives 11000/16000 = 68.75%, shown as 69%. An
        ' average of 8000 MB free gives 50%.
        Assert.Equal("75%(curr) 69%(1m) 50%(5m)  ~%(15m)", mem.Message_Usage)

        ' The job entry is the count followed by each job name, separated by slashes.
        Assert.Equal($"HostName=plmhost-01;ClientMode=FinishAndPause;DateTimeLocal={host.DateTimeLocal};DateTimeUTC={host.DateTimeUTC};CurrentExecutingJobs=2/Job1/Job2;CpuCureCount=8;RamSizeMB=16000;", host.ToString)

        ' The job client sends the snapshot as XML.
        host.JobControlActivStatusList.Add(New JobControlActivStatus_cls(JobControlActivStatusTypeEnum.JobComputer, "plmhost-01", JobControlActivStatusEnum.Inactiv, "night"))
        ' This is a round trip through XmlSerializer. The asserts below show that Equals compares
        ' values, including the TimeSpan runtime and the status list added just before.
        Dim serializer As New XmlSerializer(GetType(HostInfo_cls))
        Dim xml As New StringWriter
        serializer.Serialize(xml, host)
        Dim back = CType(serializer.Deserialize(New StringReader(xml.ToString)), HostInfo_cls)
        Assert.Equal(host, back)
        Assert.Equal(host.ToString, back.ToString)
        Assert.Equal(TimeSpan.FromMinutes(10), back.JobClientRuntimeDuration)
        Assert.Equal(5000.0F, back.freeRamMB)
        Assert.Equal("plmhost-01", back.JobControlActivStatusList.Single.Name)
        Assert.Equal(cpu.Message_Usage, back.CPUUtilizationResultGet(New HostCPUUtilizationSettings_cls With {.CpuUtilizationCheckOK = 70, .CpuUtilizationCheckERR = 90}).Message_Usage)
        ' Changing one nested average breaks equality, so Equals reaches down into the 15-minute
        ' CPU figures.
        back.SystemLoadTotalLast15Minutes.CPU.Average = 31
        Assert.NotEqual(host, back)

        ' A host that has not been given its jobs yet.
        Dim idle As New HostInfo_cls
        ' A new HostInfo_cls with no jobs set counts zero, and its log line still carries that
        ' count.
        Assert.Equal(0L, idle.ExecutingJobsCurrentN)
        Assert.Contains(";CurrentExecutingJobs=0;", idle.ToString)
    End Sub

    <Fact>
    Public Sub ResultGet_ThresholdBands()
        Dim cpuSettings As New HostCPUUtilizationSettings_cls With {.CpuUtilizationCheckOK = 70, .CpuUtilizationCheckERR = 90}
        Dim cpuStatus = Function(avg As Single) HostGet(avg, 5000).CPUUtilizationResultGet(cpuSettings)
        ' 69.4 rounds to 69, which is below 70, so the result is OK. 69.6 rounds to 70, which is
        ' not below 70, so the result is WARNING.
        Assert.Equal(HostCPUUtilizationResultEnum.OK, cpuStatus(69.4F).Status)
        Assert.Equal(HostCPUUtilizationResultEnum.WARNING, cpuStatus(69.6F).Status)
        ' 90.2 rounds to 90, which is still in the warning band up to and including ERR=90; 90.6
        ' rounds to 91 and rates Danger.
        Assert.Equal("90% Utilization, Result:WARNING:betw 70%-90%", cpuStatus(90.2F).Message_Result)
        Assert.Equal("91% Utilization, Result:Danger:>90%", cpuStatus(90.6F).Message_Result)

        Dim memSettings As New HostMemoryUsageSettings_cls With {.MemoryUsageCheckOK = 4096, .MemoryUsageCheckERR = 1024}
        Dim mem = HostGet(50, 2000).MemoryUsageResultGet(memSettings)
        Assert.Equal(HostMemoryUsageResultEnum.WARNING, mem.Status)
        ' 2000 MB free lies between 1024 and 4096, so the result is WARNING.
        Assert.StartsWith("2000mb free memory, Result:WARNING:betw ", mem.Message_Result)
        mem = HostGet(50, 500).MemoryUsageResultGet(memSettings)
        Assert.Equal("500mb free memory, Result:Danger:<1024mb", mem.Message_Result)
        ' 500 MB free of 16000 means 15500 MB used, which is 96.875%, shown as 97%.
        Assert.Equal("75%(curr) 97%(1m) 50%(5m)  ~%(15m)", mem.Message_Usage)

        ' No 1-minute average: the sampled free memory is rated, the 1-minute usage is -1.
        Dim host = HostGet(50, 0)
        ' Running 20 minutes brings the 15-minute window into use, so it shows 50% instead of ~.
        host.JobClientRuntimeDuration = TimeSpan.FromMinutes(20)
        mem = host.MemoryUsageResultGet(memSettings)
        ' A 1-minute free average of 0 counts as missing, so the sampled 4000 MB is rated instead;
        ' that is below 4096 and above 1024, so the result is WARNING.
        Assert.Equal("4000mb free memory, Result:WARNING:betw 4096mb-1024mb", mem.Message_Result)
        Assert.Equal("75%(curr) -1%(1m) 50%(5m) 50%(15m)", mem.Message_Usage)
        ' Rating does not overwrite the sampled free memory.
        Assert.Equal(4000.0F, host.freeRamMB)
    End Sub

End Class
