// Part of the stand-in for the generated vSphere 6.0 proxy (see VimService.StandIn.cs): the data types
// that 003 and 005 use, with only the members they read or set.
namespace VimApi_60
{
    public class DynamicData { }

    public class GuestOsDescriptor : DynamicData { }

    public class VirtualHardwareOption : DynamicData { }

    public class VirtualMachineCapability : DynamicData { }

    public class DatastoreOption : DynamicData { }

    public class ManagedObjectReference
    {
        public string type { get; set; }
        public string Value { get; set; }
    }

    public class ServiceContent : DynamicData
    {
        public AboutInfo about { get; set; }
        public ManagedObjectReference rootFolder { get; set; }
    }

    public class AboutInfo : DynamicData
    {
        public string fullName { get; set; }
        public string apiVersion { get; set; }
    }

    public class UserSession : DynamicData
    {
        public string userName { get; set; }
    }

    public class VirtualMachineConfigSpec : DynamicData
    {
        public bool changeTrackingEnabled { get; set; }
        public bool changeTrackingEnabledSpecified { get; set; }
    }

    public class VirtualMachineSnapshotInfo : DynamicData
    {
        public VirtualMachineSnapshotTree[] rootSnapshotList { get; set; }
    }

    public class VirtualMachineSnapshotTree : DynamicData
    {
        public ManagedObjectReference snapshot { get; set; }
        public string name { get; set; }
        public VirtualMachineSnapshotTree[] childSnapshotList { get; set; }
    }

    public class VirtualMachineFileLayoutExFileInfo : DynamicData
    {
        public string name { get; set; }
        public string type { get; set; }
        public long size { get; set; }
    }

    public class Description : DynamicData
    {
        public string label { get; set; }
    }

    public class VirtualDevice : DynamicData
    {
        public int key { get; set; }
        public Description deviceInfo { get; set; }
        public VirtualDeviceBackingInfo backing { get; set; }
        public int controllerKey { get; set; }
        public int unitNumber { get; set; }
    }

    public class VirtualDisk : VirtualDevice
    {
        public long capacityInKB { get; set; }
    }

    public class VirtualController : VirtualDevice
    {
        public int busNumber { get; set; }
    }

    public class VirtualIDEController : VirtualController { }

    public class VirtualSCSIController : VirtualController { }

    public class VirtualBusLogicController : VirtualSCSIController { }

    public class VirtualLsiLogicController : VirtualSCSIController { }

    public class VirtualLsiLogicSASController : VirtualSCSIController { }

    public class ParaVirtualSCSIController : VirtualSCSIController { }

    public class VirtualDeviceBackingInfo : DynamicData { }

    public class VirtualDeviceFileBackingInfo : VirtualDeviceBackingInfo
    {
        public string fileName { get; set; }
    }

    public class VirtualDeviceDeviceBackingInfo : VirtualDeviceBackingInfo { }

    public class VirtualDiskFlatVer1BackingInfo : VirtualDeviceFileBackingInfo { }

    public class VirtualDiskFlatVer2BackingInfo : VirtualDeviceFileBackingInfo
    {
        public bool thinProvisioned { get; set; }
        public string changeId { get; set; }
        public string uuid { get; set; }
    }

    public class VirtualDiskSparseVer1BackingInfo : VirtualDeviceFileBackingInfo { }

    public class VirtualDiskSparseVer2BackingInfo : VirtualDeviceFileBackingInfo { }

    public class VirtualDiskRawDiskMappingVer1BackingInfo : VirtualDeviceFileBackingInfo { }

    public class VirtualDiskRawDiskVer2BackingInfo : VirtualDeviceDeviceBackingInfo { }

    public class VirtualDiskPartitionedRawDiskVer2BackingInfo : VirtualDiskRawDiskVer2BackingInfo { }

    public class DiskChangeInfo : DynamicData
    {
        public long startOffset { get; set; }
        public long length { get; set; }
        public DiskChangeExtent[] changedArea { get; set; }
    }

    public class DiskChangeExtent : DynamicData
    {
        public long start { get; set; }
        public long length { get; set; }
    }
}
