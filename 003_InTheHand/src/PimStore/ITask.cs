/*
 * Wraps a native Pocket Outlook task for the Task class, which forwards its properties, Update,
 * Delete, Display and GetOid here. Getters read values through PropertyGet with an index and a
 * variant type. Setters and the action methods pass their arguments through Invoke with their own
 * index. Enum values travel as int and are cast back on read, and Copy returns a new wrapper built
 * from an interface pointer. Task.Update calls Save only when the item has been added.
 */
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;


namespace InTheHand.PimStore {
	internal class ITask : ComObject{
	





		public void ClearRecurrencePattern()
        {
            int __methodIndex = 28;
            base.Invoke(__methodIndex);
		}
        	
		public void GetRecurrencePattern(){}
        	

		/// <summary>
		/// The VT_BOOL result is unboxed straight to bool, so it must come back as a boxed bool or
		/// the cast throws InvalidCastException.
		/// </summary>
		public void get_IsRecurring( out bool pfIsRecurring)
        {
            pfIsRecurring = (bool)base.PropertyGet(36, VarEnum.VT_BOOL);
        }
        

		// special case the parameter
		public void get_Subject( out string ppwsz)
        {
            ppwsz = (string)base.PropertyGet(40, VarEnum.VT_BSTR);
        }
        
		// special case the parameter
		public void get_Categories( out string ppwsz)
        {
            ppwsz = (string)base.PropertyGet(44, VarEnum.VT_BSTR);
        }
        

		/// <summary>
		/// The VT_DATE result must come back boxed as a DateTime; Task.StartDate returns it
		/// unchanged.
		/// </summary>
		public void get_StartDateTime( out DateTime pst)
        {
            pst = (DateTime)base.PropertyGet(48, VarEnum.VT_DATE);
        }
        

		public void get_DueDateTime( out DateTime pst)
        {
            pst = (DateTime)base.PropertyGet(52, VarEnum.VT_DATE);
        }
        

		public void get_DateTimeCompleted( out DateTime pst)
        {
            pst = (DateTime)base.PropertyGet(56, VarEnum.VT_DATE);
        }
        
		/// <summary>
		/// The VT_I4 result is unboxed directly as the enum, which succeeds when the enum's
		/// underlying type is int.
		/// </summary>
		public void get_Importance( out WindowsMobile.PocketOutlook.Importance pdwPriority)
        {
            pdwPriority = (WindowsMobile.PocketOutlook.Importance)base.PropertyGet(60, VarEnum.VT_I4);
        }
        
		public void get_Complete( out bool pfCompleted)
        {
            pfCompleted = (bool)base.PropertyGet(64, VarEnum.VT_BOOL);
        }
        
		public void get_Sensitivity( out WindowsMobile.PocketOutlook.Sensitivity plSensitivity)
        {
            plSensitivity = (WindowsMobile.PocketOutlook.Sensitivity)base.PropertyGet(68, VarEnum.VT_I4);
        }
        
		public void get_TeamTask( out bool pfTeamTask)
        {
            pfTeamTask = (bool)base.PropertyGet(72, VarEnum.VT_BOOL);
        }
        
		// special case the parameter
		public void get_Body( out string ppwsz)
        {
            ppwsz = (string)base.PropertyGet(76, VarEnum.VT_BSTR);
        }
        

		public void get_ReminderSet( out bool pfReminderSet)
        {
            pfReminderSet = (bool)base.PropertyGet(80, VarEnum.VT_BOOL);
        }
        
		// special case the parameter
		public void get_ReminderSoundFile( out string ppwsz)
        {
            ppwsz = (string)base.PropertyGet(84, VarEnum.VT_BSTR);
        }
        

		public void get_ReminderTime( out DateTime pst)
        {
            pst = (DateTime)base.PropertyGet(88, VarEnum.VT_DATE);
        }
        
		public void  get_ReminderOptions(){}
        


		/// <summary>
		/// Setter indices are not the getter index plus a fixed amount. Subject reads at 40 and
		/// writes at 96, but Importance reads at 60 and writes at 112, because DateTimeCompleted
		/// has a getter at 56 and no setter. Check each index on its own when changing one.
		/// </summary>
		public void put_Subject(string pwsz)
        {
            int __methodIndex = 96;
            object[] __args = new object[] { pwsz };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_Categories(string pwsz)
        {
            int __methodIndex = 100;
            object[] __args = new object[] { pwsz };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_StartDateTime(DateTime st)
        {
            int __methodIndex = 104;
            object[] __args = new object[] { st };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_DueDateTime(DateTime st)
        {
            int __methodIndex = 108;
            object[] __args = new object[] { st };
            base.Invoke(__methodIndex, __args);
        }
        
        

		/// <summary>
		/// The enum is passed as int, so Invoke receives a plain integer rather than the enum type.
		/// </summary>
		public void put_Importance(WindowsMobile.PocketOutlook.Importance dwPriority)
        {
            int __methodIndex = 112;
            object[] __args = new object[] { (int)dwPriority };
            base.Invoke(__methodIndex, __args);
        }
        

		/// <summary>
		/// The bool goes into the argument array boxed; turning it into a native boolean is left to
		/// Invoke.
		/// </summary>
		public void put_Complete(bool fCompleted)
        {
            int __methodIndex = 116;
            object[] __args = new object[] { fCompleted};
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_Sensitivity(WindowsMobile.PocketOutlook.Sensitivity lSensitivity)
        {
            int __methodIndex = 120;
            object[] __args = new object[] { (int)lSensitivity };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_TeamTask(bool fTeamTask)
        {
            int __methodIndex = 124;
            object[] __args = new object[] { fTeamTask };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_Body(string pwsz)
        {
            int __methodIndex = 128;
            object[] __args = new object[] { pwsz };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_ReminderSet(bool fReminderSet)
        {
            int __methodIndex = 132;
            object[] __args = new object[] { fReminderSet };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_ReminderSoundFile(string pwsz)
        {
            int __methodIndex = 136;
            object[] __args = new object[] { pwsz };
            base.Invoke(__methodIndex, __args);
        }
        

		public void put_ReminderTime(DateTime st)
        {
            int __methodIndex = 140;
            object[] __args = new object[] { st };
            base.Invoke(__methodIndex, __args);
        }
        
        
        

		public void put_ReminderOptions(){}
        


		/// <summary>
		/// Save, Delete, SkipRecurrence and Display take no arguments. Task.Update reaches Save
		/// only when isAdded is set, while Task.Delete calls Delete directly.
		/// </summary>
		public void Save()
        {
            int __methodIndex = 148;
            base.Invoke(__methodIndex);
		}
        

		public void Delete()
        {
            int __methodIndex = 152;
            base.Invoke(__methodIndex);
		}
        

		public void SkipRecurrence()
        {
            int __methodIndex = 156;
            base.Invoke(__methodIndex);
		}
        

		public void Copy(out ITask ppolCopy)
        {
            // The duplicate is read as a VT_UNKNOWN property rather than through Invoke, and a
            // boxed IntPtr is expected back. A zero pointer yields a null copy instead of a
            // wrapper.
            IntPtr ippolCopy = (IntPtr)base.PropertyGet(160, VarEnum.VT_UNKNOWN);
            
            if (ippolCopy != IntPtr.Zero)
            {
                ppolCopy = (ITask)Marshal2.GetTypedObjectForIUnknown(ippolCopy, typeof(ITask));
            }
            else
            {
                ppolCopy = null;
            }

		}
        

		public void Display()
        {
            int __methodIndex = 164;
            base.Invoke(__methodIndex);
		}

        /// <summary>
        /// The object id read here is what Task.GetOid returns.
        /// </summary>
        public void get_Oid(out int poid) {
            poid = (int)base.PropertyGet(168, VarEnum.VT_I4);
        }
    }
}
