// Stand-in for the device's cemapi.dll (InTheHand.MAPI.NativeMethods) and its MAPI message store:
// a session whose stores table lists an e-mail account and the SMS store, each with a Drafts
// folder, messages that keep their properties and recipients, and SubmitMessage, which writes one
// line (account, To, CC, subject, body) into the device's outbox: the file named by DEVICE_OUTBOX,
// else outbox.txt in the current folder, as the sms.dll stand-in writes it. Every buffer lies
// below 2 GB and pointers inside MAPI structures are 32 bits, as on the device.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.MAPI
{
    public static class NativeMethods
    {
        // Buffers allocated with AllocMoreMapi, by the buffer they are chained to, and back.
        static readonly Dictionary<long, List<IntPtr>> chains = new Dictionary<long, List<IntPtr>>();
        static readonly Dictionary<long, long> parents = new Dictionary<long, long>();

        /// <summary>
        /// Does nothing with its argument and always succeeds, unlike MAPI, where MAPIInitialize
        /// sets up the subsystem for the process.
        /// </summary>
        public static int MAPIInitialize(IntPtr lpMapiInit)
        {
            return 0;
        }

        /// <summary>
        /// Ignores the window, profile, password and flags and always succeeds with a new session,
        /// whereas MAPI logs on to a profile and can fail.
        /// </summary>
        public static int MAPILogonEx(int ulUIParam, IntPtr lpszProfileName, IntPtr lpszPassword, IntPtr flFlags, out IntPtr lppSession)
        {
            lppSession = Device.Pointer(new Stubs.Mapi.Session());
            return 0;
        }

        public static IntPtr AllocMapi(int cb)
        {
            return LowMemory.Alloc(cb);
        }

        public static IntPtr AllocMoreMapi(int cb, IntPtr lpObject)
        {
            IntPtr p = LowMemory.Alloc(cb);
            lock (chains)
            {
                if (!chains.ContainsKey(lpObject.ToInt64())) chains[lpObject.ToInt64()] = new List<IntPtr>();
                chains[lpObject.ToInt64()].Add(p);
                parents[p.ToInt64()] = lpObject.ToInt64();
            }
            return p;
        }

        // Frees a buffer with the buffers chained to it; a chained buffer freed alone leaves its
        // chain.
        public static int MAPIFreeBuffer(IntPtr lpBuffer)
        {
            if (lpBuffer == IntPtr.Zero) return 0;
            List<IntPtr> more;
            long parent;
            lock (chains)
            {
                if (parents.TryGetValue(lpBuffer.ToInt64(), out parent))
                {
                    parents.Remove(lpBuffer.ToInt64());
                    chains[parent].Remove(lpBuffer);
                }
                if (chains.TryGetValue(lpBuffer.ToInt64(), out more))
                {
                    chains.Remove(lpBuffer.ToInt64());
                    foreach (IntPtr p in more) parents.Remove(p.ToInt64());
                }
            }
            if (more != null) foreach (IntPtr p in more) LowMemory.Free(p);
            LowMemory.Free(lpBuffer);
            return 0;
        }

        // A row set: its count, then rows of 12 bytes whose values (at 8 of each) are freed too.
        public static void FreeProws(IntPtr lpRows)
        {
            for (int i = 0; i < Marshal.ReadInt32(lpRows); i++) MAPIFreeBuffer(Marshal2.ReadIntPtr(lpRows, 12 + 12 * i));
            MAPIFreeBuffer(lpRows);
        }
    }
}

namespace Stubs.Mapi
{
    // Property tags: the low 16 bits are the type.
    static class Tag
    {
        public const uint EntryId = 0x0FFF0102, DisplayName = 0x3001001F, EmailAddress = 0x3003001F, RecipientType = 0x0C150003,
            Subject = 0x0037001F, Body = 0x1000001F, Drafts = 0x81040102;
        public const int Long = 0x0003, Unicode = 0x001F, Binary = 0x0102, Error = 0x000A;
    }

    // Reads and writes property values (16 bytes: tag, padding, value) in device memory.
    static class PropValues
    {
        public static Dictionary<uint, object> Read(IntPtr values, int count)
        {
            Dictionary<uint, object> props = new Dictionary<uint, object>();
            for (int i = 0; i < count; i++)
            {
                IntPtr v = new IntPtr(values.ToInt64() + 16 * i);
                uint tag = (uint)Marshal.ReadInt32(v);
                switch ((int)(tag & 0xFFFF))
                {
                    case Tag.Long: props[tag] = Marshal.ReadInt32(v, 8); break;
                    case Tag.Unicode: props[tag] = Marshal.PtrToStringUni(Marshal2.ReadIntPtr(v, 8)); break;
                    case Tag.Binary:
                        byte[] bytes = new byte[Marshal.ReadInt32(v, 8)];
                        Marshal.Copy(Marshal2.ReadIntPtr(v, 12), bytes, 0, bytes.Length);
                        props[tag] = bytes;
                        break;
                }
            }
            return props;
        }

        // The values of the tags asked for, in one buffer; a property missing is an error value.
        public static IntPtr Write(uint[] tags, Dictionary<uint, object> props)
        {
            IntPtr values = InTheHand.MAPI.NativeMethods.AllocMapi(16 * tags.Length);
            for (int i = 0; i < tags.Length; i++)
            {
                IntPtr v = new IntPtr(values.ToInt64() + 16 * i);
                object value;
                if (!props.TryGetValue(tags[i], out value))
                {
                    Marshal.WriteInt32(v, (int)(tags[i] & 0xFFFF0000) | Tag.Error);
                    Marshal.WriteInt32(v, 8, unchecked((int)0x8004010F));
                    continue;
                }
                Marshal.WriteInt32(v, (int)tags[i]);
                if (value is int) Marshal.WriteInt32(v, 8, (int)value);
                else
                {
                    byte[] bytes = value as byte[] ?? System.Text.Encoding.Unicode.GetBytes((string)value + "\0");
                    IntPtr copy = InTheHand.MAPI.NativeMethods.AllocMoreMapi(bytes.Length, values);
                    Marshal.Copy(bytes, 0, copy, bytes.Length);
                    if (value is byte[]) Marshal.WriteInt32(v, 8, bytes.Length);
                    Marshal.WriteInt32(v, value is byte[] ? 12 : 8, copy.ToInt32());
                }
            }
            return values;
        }

        public static uint[] Tags(object handle)
        {
            uint[] counted = (uint[])((GCHandle)handle).Target;
            return counted.Skip(1).Take((int)counted[0]).ToArray();
        }
    }

    // An object with properties: IMAPIProp's GetProps (20) and SetProps (32).
    abstract class PropObject : IDeviceObject
    {
        public readonly Dictionary<uint, object> Props = new Dictionary<uint, object>();

        protected PropObject()
        {
            Props[Tag.EntryId] = Guid.NewGuid().ToByteArray();
            Session.Entries.Add(this);
        }

        public bool Supports(Guid iid)
        {
            return false;
        }

        public virtual int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                case 20:
                    uint[] tags = PropValues.Tags(args[0]);
                    Device.Out(args[2], (uint)tags.Length);
                    Device.Out(args[3], PropValues.Write(tags, Props));
                    return 0;
                case 32:
                    foreach (var p in PropValues.Read((IntPtr)args[1], (int)(uint)args[0])) Props[p.Key] = p.Value;
                    return 0;
                default:
                    return unchecked((int)0x80004001);
            }
        }
    }

    // A table of rows (property sets): SetColumns (28) and QueryRows (76), which moves on.
    class Table : IDeviceObject
    {
        readonly List<Dictionary<uint, object>> rows;
        uint[] columns = new uint[0];
        int position;

        public Table(IEnumerable<Dictionary<uint, object>> rows)
        {
            this.rows = rows.ToList();
        }

        public bool Supports(Guid iid)
        {
            return false;
        }

        public int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                case 28:
                    columns = PropValues.Tags(args[0]);
                    return 0;
                case 76:
                    List<Dictionary<uint, object>> next = rows.Skip(position).Take((int)args[0]).ToList();
                    position += next.Count;
                    IntPtr set = InTheHand.MAPI.NativeMethods.AllocMapi(4 + 12 * next.Count);
                    Marshal.WriteInt32(set, next.Count);
                    for (int i = 0; i < next.Count; i++)
                    {
                        Marshal.WriteInt32(set, 8 + 12 * i, columns.Length);
                        Marshal.WriteInt32(set, 12 + 12 * i, PropValues.Write(columns, next[i]).ToInt32());
                    }
                    Device.Out(args[2], set);
                    return 0;
                default:
                    return unchecked((int)0x80004001);
            }
        }
    }

    class Store : PropObject
    {
        public readonly Folder Drafts;

        public Store(string name)
        {
            Props[Tag.DisplayName] = name;
            Drafts = new Folder(this);
            Props[Tag.Drafts] = Drafts.Props[Tag.EntryId];
        }
    }

    // A folder: GetContentsTable (56) and CreateMessage (76).
    class Folder : PropObject
    {
        public readonly Store Store;
        public readonly List<Message> Messages = new List<Message>();

        public Folder(Store store)
        {
            Store = store;
        }

        public override int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                case 56:
                    Device.Out(args[1], Device.Pointer(new Table(Messages.Select(m => m.Props))));
                    return 0;
                case 76:
                    Message message = new Message(this);
                    Messages.Add(message);
                    Device.Out(args[2], Device.Pointer(message));
                    return 0;
                default:
                    return base.Invoke(offset, args);
            }
        }
    }

    // A message: GetRecipientTable (72), ModifyRecipients (76) and SubmitMessage (80).
    class Message : PropObject
    {
        readonly Folder folder;
        readonly List<Dictionary<uint, object>> recipients = new List<Dictionary<uint, object>>();

        public Message(Folder folder)
        {
            this.folder = folder;
        }

        public override int Invoke(int offset, object[] args)
        {
            switch (offset)
            {
                case 72:
                    Device.Out(args[1], Device.Pointer(new Table(recipients)));
                    return 0;
                case 76:
                    // An address list: its count, then entries of 12 bytes (padding, value count,
                    // pointer to the values). Flag 2 adds them; any other replaces the list.
                    IntPtr list = (IntPtr)args[1];
                    if ((uint)args[0] != 2) recipients.Clear();
                    for (int i = 0; i < Marshal.ReadInt32(list); i++)
                        recipients.Add(PropValues.Read(Marshal2.ReadIntPtr(list, 12 + 12 * i), Marshal.ReadInt32(list, 8 + 12 * i)));
                    return 0;
                // Unlike MAPI, which hands a submitted message on for delivery, this appends its
                // outbox line at once and drops the message from its folder.
                case 80:
                    Outbox.Write(folder.Store.Props[Tag.DisplayName], Recipients(1), Recipients(2), Get(Tag.Subject), Get(Tag.Body));
                    folder.Messages.Remove(this);
                    return 0;
                default:
                    return base.Invoke(offset, args);
            }
        }

        object Get(uint tag)
        {
            object value;
            return Props.TryGetValue(tag, out value) ? value : "";
        }

        string Recipients(int type)
        {
            return string.Join("; ", recipients.Where(r => (int)r[Tag.RecipientType] == type).Select(r =>
                r.ContainsKey(Tag.DisplayName) ? "\"" + r[Tag.DisplayName] + "\" <" + r[Tag.EmailAddress] + ">" : (string)r[Tag.EmailAddress]));
        }
    }

    // The device's outbox, shared with the sms.dll stand-in: one line a message, fields between
    // tabs, line breaks written as \n.
    static class Outbox
    {
        public static void Write(params object[] fields)
        {
            string path = Environment.GetEnvironmentVariable("DEVICE_OUTBOX");
            File.AppendAllText(string.IsNullOrEmpty(path) ? "outbox.txt" : path,
                string.Join("\t", fields.Select(f => f.ToString().Replace("\r", "").Replace("\n", "\\n"))) + "\n");
        }
    }

    // The session: GetMsgStoresTable (16), OpenMsgStore (20), OpenEntry (36), CompareEntryIDs
    // (40) and Logoff (68).
    class Session : IDeviceObject
    {
        public static readonly List<PropObject> Entries = new List<PropObject>();
        static readonly Store[] stores = { new Store("Outlook E-Mail"), new Store("SMS") };

        public bool Supports(Guid iid)
        {
            return false;
        }

        static PropObject Find(object entryId)
        {
            byte[] id = (byte[])((GCHandle)entryId).Target;
            lock (Entries) return Entries.FirstOrDefault(e => ((byte[])e.Props[Tag.EntryId]).SequenceEqual(id));
        }

        public int Invoke(int offset, object[] args)
        {
            PropObject entry;
            switch (offset)
            {
                case 16:
                    Device.Out(args[1], Device.Pointer(new Table(stores.Select(s => s.Props))));
                    return 0;
                case 20:
                case 36:
                    entry = Find(args[offset == 20 ? 2 : 1]);
                    if (entry == null) return unchecked((int)0x8004010F);
                    if (offset == 36) Device.Out(args[4], entry is Store ? 1 : entry is Folder ? 3 : 5);
                    Device.Out(args[5], Device.Pointer(entry));
                    return 0;
                case 40:
                    Device.Out(args[5], ((byte[])((GCHandle)args[1]).Target).SequenceEqual((byte[])((GCHandle)args[3]).Target) ? 1 : 0);
                    return 0;
                // Logoff does nothing in this stub and always succeeds.
                case 68:
                    return 0;
                default:
                    return unchecked((int)0x80004001);
            }
        }
    }
}
