// Stand-in for the device's Pocket Outlook store: an in-memory store behind the application
// object's class id, with its default folders, their item collections and the items, answering the
// vtable offsets of IPOutlookApp, IFolder, IPOutlookItemCollection, ITask, IContact and
// IAppointment. Its contacts come from contacts.txt beside this assembly (tab-separated, a header
// line of IContact property names).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using InTheHand.Runtime.InteropServices;

namespace Stubs.PocketOutlook
{
    // One kind of item: its interface, item type, default folder and vtable offsets.
    class Kind
    {
        public readonly Guid Iid;
        public readonly int ItemType, FolderType, Save, Delete, Copy, Display, Oid;
        readonly int getters, setters;
        readonly string[] getNames, setNames;

        public Kind(string iid, int itemType, int folderType, int getters, string[] getNames, int setters, string[] setNames, int save, int delete, int copy, int display, int oid)
        {
            Iid = new Guid(iid);
            ItemType = itemType; FolderType = folderType;
            this.getters = getters; this.getNames = getNames; this.setters = setters; this.setNames = setNames;
            Save = save; Delete = delete; Copy = copy; Display = display; Oid = oid;
        }

        public string Getter(int offset) { return Name(getNames, offset - getters); }
        public string Setter(int offset) { return Name(setNames, offset - setters); }

        static string Name(string[] names, int at)
        {
            return at >= 0 && at % 4 == 0 && at / 4 < names.Length ? names[at / 4] : null;
        }
    }

    static class Store
    {
        const string TaskIid = "37C78CE0-202C-11d2-8F18-0000F87A4335";
        static readonly string[] taskNames = { "Subject", "Categories", "StartDate", "DueDate", "Importance", "Complete", "Sensitivity", "TeamTask", "Body", "ReminderSet", "ReminderSoundFile", "ReminderTime" };
        static readonly string[] appointmentNames = { "Subject", "Location", "Categories", "Start", "Duration", "End", "AllDayEvent", "BusyStatus", "Sensitivity", "Body", "ReminderSet", "ReminderSoundFile", "ReminderMinutesBeforeStart" };
        static readonly string[] contactNames = ("Birthday Anniversary BusinessFaxNumber CompanyName Department Email1Address MobileTelephoneNumber OfficeLocation PagerNumber " +
            "BusinessTelephoneNumber JobTitle HomeTelephoneNumber Email2Address Spouse Email3Address Home2TelephoneNumber HomeFaxNumber CarTelephoneNumber " +
            "AssistantName AssistantTelephoneNumber Children Categories WebPage Business2TelephoneNumber Title FirstName MiddleName LastName Suffix " +
            "HomeAddressStreet HomeAddressCity HomeAddressState HomeAddressPostalCode HomeAddressCountry OtherAddressStreet OtherAddressCity OtherAddressState " +
            "OtherAddressPostalCode OtherAddressCountry BusinessAddressStreet BusinessAddressCity BusinessAddressState BusinessAddressPostalCode " +
            "BusinessAddressCountry RadioTelephoneNumber FileAs Body YomiCompanyName YomiFirstName YomiLastName").Split(' ');

        public static readonly Kind[] Kinds = {
            new Kind("5B43F691-202C-11d2-8F18-0000F87A4335", 1, 9, 36, new[] { "IsRecurring" }.Concat(appointmentNames.Take(10)).Concat(new[] { "Recipients", "MeetingStatus" }).Concat(appointmentNames.Skip(10)).ToArray(),
                     104, appointmentNames, 160, 168, 176, 180, 184),
            new Kind("7F804E40-2010-11d2-8F18-0000F87A4335", 2, 10, 28, contactNames, 228, contactNames, 428, 432, 436, 440, 444),
            new Kind(TaskIid, 3, 13, 36, new[] { "IsRecurring" }.Concat(taskNames.Take(4)).Concat(new[] { "DateCompleted" }).Concat(taskNames.Skip(4)).ToArray(),
                     96, taskNames, 148, 152, 160, 164, 168),
        };

        // Saved items by oid; an oid identifies an item of any kind.
        public static readonly SortedDictionary<int, Item> Items = new SortedDictionary<int, Item>();
        static int nextOid = 1;

        static Store()
        {
            string[] lines = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(typeof(Store).Assembly.Location), "contacts.txt"));
            string[] header = lines[0].Split('\t');
            foreach (string line in lines.Skip(1).Where(l => l.Trim().Length > 0))
            {
                Item contact = new Item(Kinds[1]);
                string[] values = line.Split('\t');
                for (int i = 0; i < values.Length; i++) contact.Props[header[i]] = values[i];
                Save(contact);
            }
        }

        public static void Save(Item item)
        {
            if (item.Oid == 0) item.Oid = nextOid++;
            Items[item.Oid] = item;
        }
    }

    class Item : IDeviceObject
    {
        public readonly Kind Kind;
        public int Oid;
        public readonly Dictionary<string, object> Props = new Dictionary<string, object>();

        public Item(Kind kind)
        {
            Kind = kind;
        }

        public bool Supports(Guid iid)
        {
            return iid == Kind.Iid;
        }

        /// <summary>
        /// The Display offset only writes a line to standard error, where Pocket Outlook shows the
        /// item on the screen.
        /// </summary>
        public int Invoke(int offset, object[] args)
        {
            string name;
            object value;
            if (offset == Kind.Oid) Device.Out(args[0], Oid);
            else if (offset == Kind.Save) Store.Save(this);
            else if (offset == Kind.Delete)
            {
                Store.Items.Remove(Oid);
                Oid = 0;
            }
            else if (offset == Kind.Copy)
            {
                Item copy = new Item(Kind);
                foreach (var p in Props) copy.Props[p.Key] = p.Value;
                Device.Out(args[0], Device.Pointer(copy));
            }
            else if (offset == Kind.Display) Console.Error.WriteLine("Pocket Outlook displays item " + Oid);
            else if ((name = Kind.Getter(offset)) != null)
            {
                if (Props.TryGetValue(name, out value)) Device.Out(args[0], value);
            }
            else if ((name = Kind.Setter(offset)) != null)
            {
                Props[name] = args[0];
                // Completing a task dates it.
                if (name == "Complete") Props["DateCompleted"] = (bool)args[0] ? DateTime.Today : new DateTime();
            }
            else return unchecked((int)0x80004001);
            return 0;
        }
    }

    class Folder : IDeviceObject
    {
        readonly Kind kind;

        public Folder(Kind kind)
        {
            this.kind = kind;
        }

        public bool Supports(Guid iid)
        {
            return false;
        }

        public int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                case 28: Device.Out(args[0], Device.Pointer(new Items(kind))); return 0;
                case 32: Device.Out(args[0], kind.ItemType); return 0;
                default: return unchecked((int)0x80004001);
            }
        }
    }

    // A folder's items, live, in oid order until Sort orders them by a property.
    class Items : IDeviceObject
    {
        readonly Kind kind;
        string sortBy;
        bool descending;

        public Items(Kind kind)
        {
            this.kind = kind;
        }

        public bool Supports(Guid iid)
        {
            return false;
        }

        List<Item> View()
        {
            List<Item> items = Store.Items.Values.Where(i => i.Kind == kind).ToList();
            if (sortBy != null)
            {
                items = items.OrderBy(i => { object v; return i.Props.TryGetValue(sortBy, out v) ? v : ""; }).ToList();
                if (descending) items.Reverse();
            }
            return items;
        }

        public int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                case 32:
                    Device.Out(args[0], View().Count);
                    return 0;
                case 44:
                    List<Item> items = View();
                    int index = (int)args[0];
                    if (index < 1 || index > items.Count) return unchecked((int)0x80070057);
                    Device.Out(args[1], Device.Pointer(items[index - 1]));
                    return 0;
                case 56:
                    sortBy = ((string)args[0]).Trim('[', ']');
                    descending = (bool)args[1];
                    return 0;
                default:
                    return unchecked((int)0x80004001);
            }
        }
    }

    // The application object behind IPOutlookApp's class id.
    public class Application : IDeviceObject
    {
        public static readonly Guid ClassId = new Guid("05058F23-20BE-11d2-8F18-0000F87A4335");
        // How many applications are logged on.
        public static int LoggedOn;
        static readonly Dictionary<int, Folder> folders = new Dictionary<int, Folder>();

        public bool Supports(Guid iid)
        {
            return false;
        }

        public int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                // Logon and Logoff only move a counter, and no other call here checks it, whereas
                // Pocket Outlook must be logged on before its folders and items can be used.
                case 28: LoggedOn++; return 0;
                case 32: LoggedOn--; return 0;
                case 40:
                    Kind kind = Store.Kinds.FirstOrDefault(k => k.FolderType == (int)args[0]);
                    if (kind == null) return unchecked((int)0x80070057);
                    lock (folders)
                    {
                        if (!folders.ContainsKey(kind.FolderType)) folders[kind.FolderType] = new Folder(kind);
                        Device.Out(args[1], Device.Pointer(folders[kind.FolderType]));
                    }
                    return 0;
                case 44:
                    kind = Store.Kinds.FirstOrDefault(k => k.ItemType == (int)args[0]);
                    if (kind == null) return unchecked((int)0x80070057);
                    Device.Out(args[1], Device.Pointer(new Item(kind)));
                    return 0;
                case 48:
                    Item item;
                    if (!Store.Items.TryGetValue((int)args[0], out item)) return unchecked((int)0x80004005);
                    Device.Out(args[1], Device.Pointer(item));
                    return 0;
                default:
                    return unchecked((int)0x80004001);
            }
        }
    }
}
