' The program keeps its state in globals (gMIL, gVSettings, gVideoCTRL), so tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: Xunit.TestCollectionOrderer("VDM10NET.Tests.TerminateLast", "VDM10NET.Tests")>
