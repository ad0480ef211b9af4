// Stand-in for a vCenter behind the generated vSphere 6.0 proxy: these VimService members work on an
// inventory XML file (Url is its file URL) and on datastore folders beside that file, with
// no SOAP traffic. Snapshots and change tracking change in memory only; tasks finish at once.
// RetrieveProperty takes the place of the property collector.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace VimApi_60
{
    public partial class VimService
    {
        private XDocument inventory;
        private readonly Dictionary<string, XElement> objects = new Dictionary<string, XElement>();
        private int nextId;
        private static readonly Dictionary<string, string> types = new Dictionary<string, string> { { "folder", "Folder" }, { "datacenter", "Datacenter" }, { "vm", "VirtualMachine" }, { "snapshot", "VirtualMachineSnapshot" }, { "task", "Task" } };

        public ServiceContent RetrieveServiceContent(ManagedObjectReference _this)
        {
            var root = Inventory.Root;
            return new ServiceContent
            {
                about = new AboutInfo { fullName = (string)root.Attribute("fullName"), apiVersion = (string)root.Attribute("apiVersion") },
                rootFolder = RefOf(root.Element("folder"))
            };
        }

        public UserSession Login(ManagedObjectReference _this, string userName, string password, string locale)
        {
            if (userName != (string)Inventory.Root.Attribute("user") || password != (string)Inventory.Root.Attribute("password"))
            {
                // Wrong credentials throw UnauthorizedAccessException here, where the vSphere
                // service answers with an InvalidLogin SOAP fault.
                throw new UnauthorizedAccessException("Cannot complete login due to an incorrect user name or password.");
            }
            return new UserSession { userName = userName };
        }

        /// <summary>
        /// The body is empty, so no session ends here, unlike vSphere.
        /// </summary>
        public void Logout(ManagedObjectReference _this)
        {
        }

        /// <summary>The direct child of a folder or datacenter with this name, or null.</summary>
        public ManagedObjectReference FindChild(ManagedObjectReference _this, ManagedObjectReference entity, string name)
        {
            return Children(Find(entity)).Where(e => (string)e.Attribute("name") == name).Select(RefOf).FirstOrDefault();
        }

        /// <summary>One property of a managed object, by its property path.</summary>
        public object RetrieveProperty(ManagedObjectReference obj, string propertyPath)
        {
            var element = Find(obj);
            // Every task reports success at once, and a snapshot answers with its virtual
            // machine's properties, unlike vSphere, where a snapshot object has its own
            // properties.
            if (element.Name == "task" && propertyPath == "info.state") return "success";
            if (element.Name == "snapshot") element = element.Parent;
            switch (propertyPath)
            {
                case "name":
                    return (string)element.Attribute("name");
                case "childEntity":
                    return Children(element).Select(RefOf).ToArray();
            }
            if (element.Name != "vm") throw new ArgumentException("InvalidProperty: " + propertyPath);
            switch (propertyPath)
            {
                case "runtime.powerState":
                    return (string)element.Attribute("powerState");
                case "capability.changeTrackingSupported":
                    return (bool)element.Attribute("changeTrackingSupported");
                case "config.changeTrackingEnabled":
                    return (bool)element.Attribute("changeTrackingEnabled");
                case "config.files.vmPathName":
                    return (string)element.Attribute("vmPathName");
                case "snapshot":
                    return SnapshotInfo(element);
                case "layoutEx.file":
                    return element.Elements("file").Select(f =>
                    {
                        var file = new FileInfo(LocalPath((string)f.Attribute("name")));
                        return new VirtualMachineFileLayoutExFileInfo { name = (string)f.Attribute("name"), type = (string)f.Attribute("type"), size = file.Exists ? file.Length : 0 };
                    }).ToArray();
                case "config.hardware.device":
                    return Devices(element);
            }
            throw new ArgumentException("InvalidProperty: " + propertyPath);
        }

        /// <summary>
        /// Only the change tracking setting of the spec is applied here; vSphere applies every
        /// member that is set.
        /// </summary>
        public ManagedObjectReference ReconfigVM_Task(ManagedObjectReference _this, VirtualMachineConfigSpec spec)
        {
            if (spec.changeTrackingEnabledSpecified)
            {
                Find(_this).SetAttributeValue("changeTrackingEnabled", spec.changeTrackingEnabled ? "true" : "false");
            }
            return NewTask();
        }

        /// <summary>Nothing is cached here, so there is nothing to refresh.</summary>
        public void RefreshStorageInfo(ManagedObjectReference _this)
        {
            Find(_this);
        }

        /// <summary>
        /// Nothing is reset here, unlike vSphere; only the reference is checked.
        /// </summary>
        public ManagedObjectReference ResetVM_Task(ManagedObjectReference _this)
        {
            Find(_this);
            return NewTask();
        }

        /// <summary>
        /// Memory and quiesce are ignored and no disk files change, unlike vSphere, which writes
        /// delta disks for a new snapshot.
        /// </summary>
        public ManagedObjectReference CreateSnapshot_Task(ManagedObjectReference _this, string name, string description, bool memory, bool quiesce)
        {
            var snapshot = new XElement("snapshot", new XAttribute("name", name), new XAttribute("description", description ?? string.Empty));
            Find(_this).Add(snapshot);
            RefOf(snapshot);
            return NewTask();
        }

        /// <summary>
        /// Both flags are ignored: only this snapshot goes, and its successor becomes the child of
        /// its predecessor, whereas vSphere with removeChildren also removes the snapshots below
        /// it.
        /// </summary>
        public ManagedObjectReference RemoveSnapshot_Task(ManagedObjectReference _this, bool removeChildren, bool consolidate)
        {
            Find(_this).Remove();
            objects.Remove(_this.Value);
            return NewTask();
        }

        /// <summary>
        /// Change tracking of the stand-in: a disk's change id is its file's last write time. A query
        /// with the disk's current change id answers no changes; any other id ("*" included) answers
        /// the rest of the disk from startOffset as changed.
        /// </summary>
        public DiskChangeInfo QueryChangedDiskAreas(ManagedObjectReference _this, ManagedObjectReference snapshot, int deviceKey, long startOffset, string changeId)
        {
            // The snapshot is only checked to exist: the answer reflects the current disk file,
            // not the disk as of that snapshot as in vSphere.
            var vm = Find(_this);
            Find(snapshot);
            var disk = vm.Elements("disk").FirstOrDefault(d => (int)d.Attribute("key") == deviceKey);
            if (disk == null) throw new ArgumentException("InvalidArgument: deviceKey " + deviceKey);
            var file = new FileInfo(LocalPath((string)disk.Attribute("fileName")));
            var remaining = Math.Max(0, file.Length - startOffset);
            var changed = changeId != ChangeIdOf(file) && remaining > 0;
            return new DiskChangeInfo
            {
                startOffset = startOffset,
                length = remaining,
                changedArea = changed ? new[] { new DiskChangeExtent { start = startOffset, length = remaining } } : new DiskChangeExtent[0]
            };
        }

        /// <summary>The local file of a datastore path such as "[datastore1] vm/vm.vmdk": the datastore is a folder beside the inventory.</summary>
        public string LocalPath(string datastorePath)
        {
            var close = datastorePath.IndexOf(']');
            var relative = datastorePath.Substring(1, close - 1) + "/" + datastorePath.Substring(close + 1).Trim();
            return new Uri(new Uri(Url), relative).LocalPath;
        }

        private XDocument Inventory
        {
            get
            {
                if (inventory == null)
                {
                    inventory = XDocument.Load(new Uri(Url).LocalPath);
                    foreach (var element in inventory.Root.Descendants().Where(e => e.Name == "folder" || e.Name == "datacenter" || e.Name == "vm" || e.Name == "snapshot"))
                    {
                        RefOf(element);
                    }
                }
                return inventory;
            }
        }

        private static IEnumerable<XElement> Children(XElement element)
        {
            return element.Elements().Where(e => e.Name == "folder" || e.Name == "datacenter" || e.Name == "vm");
        }

        private XElement Find(ManagedObjectReference reference)
        {
            XElement element;
            if (reference == null || Inventory == null || !objects.TryGetValue(reference.Value, out element))
            {
                throw new ArgumentException("ManagedObjectNotFound: " + (reference == null ? "null" : reference.Value));
            }
            return element;
        }

        private ManagedObjectReference RefOf(XElement element)
        {
            var value = (string)element.Attribute("moRef");
            if (value == null)
            {
                value = element.Name.LocalName + "-" + (++nextId);
                element.SetAttributeValue("moRef", value);
                objects[value] = element;
            }
            return new ManagedObjectReference { type = types[element.Name.LocalName], Value = value };
        }

        private ManagedObjectReference NewTask()
        {
            return RefOf(new XElement("task"));
        }

        private VirtualMachineSnapshotInfo SnapshotInfo(XElement vm)
        {
            // The snapshots form one chain, each the child of the one taken before it.
            VirtualMachineSnapshotTree[] list = null;
            foreach (var snapshot in vm.Elements("snapshot").Reverse())
            {
                list = new[] { new VirtualMachineSnapshotTree { snapshot = RefOf(snapshot), name = (string)snapshot.Attribute("name"), childSnapshotList = list } };
            }
            return list == null ? null : new VirtualMachineSnapshotInfo { rootSnapshotList = list };
        }

        private static string ChangeIdOf(FileInfo file)
        {
            return file.LastWriteTimeUtc.Ticks.ToString();
        }

        /// <summary>
        /// Only controllers and disks are listed, unlike vSphere; an unknown controller kind
        /// becomes an LSI Logic controller and an unknown backing a flat version 2 one.
        /// </summary>
        private VirtualDevice[] Devices(XElement vm)
        {
            var devices = new List<VirtualDevice>();
            foreach (var controller in vm.Elements("controller"))
            {
                VirtualController device;
                switch ((string)controller.Attribute("kind"))
                {
                    case "ide": device = new VirtualIDEController(); break;
                    case "buslogic": device = new VirtualBusLogicController(); break;
                    case "lsilogicSAS": device = new VirtualLsiLogicSASController(); break;
                    case "paravirtual": device = new ParaVirtualSCSIController(); break;
                    default: device = new VirtualLsiLogicController(); break;
                }
                device.key = (int)controller.Attribute("key");
                device.busNumber = (int)controller.Attribute("busNumber");
                devices.Add(device);
            }
            foreach (var disk in vm.Elements("disk"))
            {
                var fileName = (string)disk.Attribute("fileName");
                var file = new FileInfo(LocalPath(fileName));
                VirtualDeviceBackingInfo backing;
                switch ((string)disk.Attribute("backing"))
                {
                    case "flatVer1": backing = new VirtualDiskFlatVer1BackingInfo { fileName = fileName }; break;
                    case "sparseVer1": backing = new VirtualDiskSparseVer1BackingInfo { fileName = fileName }; break;
                    case "sparseVer2": backing = new VirtualDiskSparseVer2BackingInfo { fileName = fileName }; break;
                    case "rawDiskMappingVer1": backing = new VirtualDiskRawDiskMappingVer1BackingInfo { fileName = fileName }; break;
                    case "rawDiskVer2": backing = new VirtualDiskRawDiskVer2BackingInfo(); break;
                    case "partitionedRawDiskVer2": backing = new VirtualDiskPartitionedRawDiskVer2BackingInfo(); break;
                    default:
                        backing = new VirtualDiskFlatVer2BackingInfo
                        {
                            fileName = fileName,
                            thinProvisioned = (bool?)disk.Attribute("thin") ?? false,
                            changeId = file.Exists ? ChangeIdOf(file) : null,
                            uuid = (string)disk.Attribute("uuid")
                        };
                        break;
                }
                devices.Add(new VirtualDisk
                {
                    key = (int)disk.Attribute("key"),
                    controllerKey = (int)disk.Attribute("controllerKey"),
                    unitNumber = (int)disk.Attribute("unitNumber"),
                    deviceInfo = new Description { label = (string)disk.Attribute("label") },
                    backing = backing,
                    capacityInKB = file.Exists ? (file.Length + 1023) / 1024 : 0
                });
            }
            return devices.ToArray();
        }
    }
}
