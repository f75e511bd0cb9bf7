/*
 * Routes key presses from every WPF window to delegates or commands that modules register for
 * given characters, optionally requiring Ctrl. A single lazily created instance installs KeyDown
 * and KeyUp class handlers on Window, tracks the Ctrl state, and keeps the registrations in a
 * list. For each module it also keeps the objects last reported as focused. On a key press it acts
 * only for the focused module, firing the first registration whose owner and scope fit that focus
 * and whose character equals the key. A module's keys can fire only after SetFocusedUiObject, and
 * StopListening drops its registrations and focus state.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Input;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System.Windows;

namespace Infrastructure.Utility
{
    public sealed class KeyboardEventListener
    {
        /// <summary>
        /// Volatile so that a thread seeing a non-null reference in the unlocked check also sees a
        /// fully built instance.
        /// </summary>
        private static volatile KeyboardEventListener INSTANCE = null;
        private static readonly object syncRoot = new Object();

        /// <summary>
        /// Registrations in the order added; KeyDown scans them in this order and fires only the
        /// first match, so earlier registrations win.
        /// </summary>
        private readonly List<ListenForKeyBase> m_listenForKeys = new List<ListenForKeyBase>();
        /// <summary>
        /// Per-module focus state, created on demand by SetFocusedUiObject and removed by
        /// StopListening.
        /// </summary>
        private readonly Dictionary<IModule, OwnerObject> m_activeModules = new Dictionary<IModule, OwnerObject>();

        /// <summary>
        /// Set by a Ctrl key-down, cleared by Ctrl key-up or after any other key-down that reaches
        /// the registration scan.
        /// </summary>
        private bool m_ctrlIsDown = false;
        private ASLog m_log = null;
        /// <summary>
        /// Module whose registrations may fire; null until SetFocusedUiObject is first called, or
        /// after that module stops listening.
        /// </summary>
        private OwnerObject m_focusedOwner;

        private KeyboardEventListener()
        {
            // Class handlers run for every Window instance, and the final true makes them run even
            // when an earlier handler already marked the event handled.
            EventManager.RegisterClassHandler(typeof(Window), Keyboard.KeyUpEvent, new KeyEventHandler(KeyUp), true);
            EventManager.RegisterClassHandler(typeof(Window), Keyboard.KeyDownEvent, new KeyEventHandler(KeyDown), true);

            m_log = ASLogManager.Instance.GetLogger(typeof(KeyboardEventListener));
        }

        public void BeginListening(char listenFor, bool ctrlPressed, KeyDownEventHandler eventHandler, object scope, IModule objectOwner, object parms = null)
        {
            BeginListening(new char[] { listenFor }, ctrlPressed, eventHandler, scope, objectOwner, parms);
        }

        /// <summary>
        /// Wraps the delegate in a ListenForKey; any listed character triggers it, and parms stays
        /// on the registration, where the handler reaches it through KeyDownEventArgs.ListenFor.
        /// </summary>
        public void BeginListening(char[] listenFor, bool ctrlPressed, KeyDownEventHandler eventHandler, object scope, IModule objectOwner, object parms = null)
        {
            ListenForKey t = new ListenForKey();
            t.CharToListenFor = new List<char>(listenFor);
            t.CtrlPressed = ctrlPressed;
            t.KeyPressed += eventHandler;
            t.Owner = objectOwner;
            t.Parms = parms;
            t.Scope = scope;

            BeginListening(t);
        }

        /// <summary>
        /// Shortcut for a command bound to Ctrl plus one character.
        /// </summary>
        public void BeginListeningCtrlKey(char listenFor, System.Windows.Input.ICommand command, object scope, IModule objectOwner, object commandParameter = null)
        {
            BeginListening(listenFor, true, command, scope, objectOwner, commandParameter);
        }

        /// <summary>
        /// Wraps a command; when matched it runs with commandParameter, but only if CanExecute
        /// returns true.
        /// </summary>
        public void BeginListening(char listenFor, bool ctrlPressed, System.Windows.Input.ICommand command, object scope, IModule objectOwner, object commandParameter = null)
        {
            ListenForKeyCommand t = new ListenForKeyCommand();
            t.CharToListenFor = new List<char>() { listenFor };
            t.Command = command;
            t.CommandParameter = commandParameter;
            t.CtrlPressed = ctrlPressed;
            t.Scope = scope;
            t.Owner = objectOwner;

            BeginListening(t);
        }

        /// <summary>
        /// There is no duplicate check, so the same key may be registered twice, and then only the
        /// earlier registration fires.
        /// </summary>
        private void BeginListening(ListenForKeyBase item)
        {
            m_listenForKeys.Add(item);
        }

        /// <summary>
        /// Switches focus only to a module already known from SetFocusedUiObject; an unknown module
        /// leaves the current focus unchanged.
        /// </summary>
        public void SetFocusedModule(IModule focusOn)
        {
            if (m_activeModules.ContainsKey(focusOn))
            {
                m_focusedOwner = m_activeModules[focusOn];
            }
        }

        /// <summary>
        /// Null objects are ignored. Otherwise the owner becomes focused, and the object replaces
        /// any object of the same runtime type that was focused before for that owner.
        /// </summary>
        public void SetFocusedUiObject(IModule owner, object focusOn)
        {
            if (focusOn == null)
                return;

            if (!m_activeModules.ContainsKey(owner))
            {
                m_activeModules.Add(owner, new OwnerObject(owner));
            }

            m_focusedOwner = m_activeModules[owner];
            m_focusedOwner.AddFocus(focusOn);
        }

        private void KeyUp(object sender, KeyEventArgs e)
        {
            if (IsCtrl(e.Key))
            {
                m_ctrlIsDown = false;
            }
        }

        /// <summary>
        /// Ctrl presses only update the flag and never trigger handlers.
        /// </summary>
        private void KeyDown(object sender, KeyEventArgs e)
        {
            if (IsCtrl(e.Key))
            {
                m_ctrlIsDown = true;
                return;
            }

            if (m_focusedOwner == null)
                return;

            // Nothing fires until the focused module has at least one focused object, even for
            // registrations scoped to the module itself.
            if (m_focusedOwner.FocusedObjects == null || m_focusedOwner.FocusedObjects.Count == 0)
                return;

            foreach (ListenForKeyBase item in this.m_listenForKeys)
            {
                if (m_focusedOwner.ListeningForThisKey(item))
                {
                    // Registrations without the Ctrl requirement also match while Ctrl is held, so
                    // Ctrl+S can fire a plain S binding.
                    if ((item.CtrlPressed && m_ctrlIsDown) || !item.CtrlPressed)
                    {
                        // The WPF key is turned into its Win32 virtual-key code and read as a
                        // character, so letters come out in upper case. For example, Key.S gives
                        // 0x53, which is 'S', so a registration on 's' never matches.
                        char c = (char)KeyInterop.VirtualKeyFromKey(e.Key);

                        if (item.CharToListenFor.Contains(c))
                        {
                            try
                            {
                                item.FireEvent(sender, e, c);
                                // The break follows a successful fire only; a handler that throws
                                // is logged and the scan goes on to later registrations.
                                break;
                            }
                            catch (Exception ex)
                            {
                                m_log.Warning("Exception while firing keypress event", ex);
                            }
                        }
                    }
                }
            }

            // Clearing here means a second key pressed while Ctrl stays held is seen without Ctrl,
            // unless another Ctrl key-down arrives in between.
            m_ctrlIsDown = false;
        }

        private bool IsCtrl(Key key)
        {
            return (key == Key.LeftCtrl || key == Key.RightCtrl);
        }

        public void StopListening(IModule objectOwner)
        {
            if (objectOwner == null)
                return;

            int index = 0;
            // The index advances only when nothing was removed, so adjacent registrations of the
            // same owner are all dropped.
            while (index < this.m_listenForKeys.Count)
            {
                if (m_listenForKeys[index].Owner.Equals(objectOwner))
                {
                    m_listenForKeys.RemoveAt(index);
                }
                else
                {
                    ++index;
                }
            }

            if (m_activeModules.ContainsKey(objectOwner))
            {
                m_activeModules.Remove(objectOwner);
            }

            // Focus is cleared only when the removed module was the focused one.
            if (m_focusedOwner != null && m_focusedOwner.Owner == objectOwner)
            {
                m_focusedOwner = null;
            }
        }

        /// <summary>
        /// The second null check inside the lock makes concurrent first calls build only one
        /// instance, so the class handlers are registered once.
        /// </summary>
        public static KeyboardEventListener Instance
        {
            get
            {
                // Performance enhancement with nested locking
                if (INSTANCE == null)
                {
                    lock (syncRoot)
                    {
                        if (INSTANCE == null)
                            INSTANCE = new KeyboardEventListener();
                    }
                }

                return INSTANCE;
            }
        }
    }

    /// <summary>
    /// Arguments for ListenForKey delegates; command registrations never create them.
    /// </summary>
    public class KeyDownEventArgs : EventArgs
    {
        public KeyEventArgs KeyEvent { get; set; }
        public ListenForKey ListenFor { get; set; }
        public char Key { get; set; }
    }

    public class ListenForKey : ListenForKeyBase
    {
        public object Parms { get; set; }

        public event KeyDownEventHandler KeyPressed;

        /// <summary>
        /// With no delegate attached this does nothing, yet it still returns normally, so KeyDown
        /// counts the key as handled and stops scanning.
        /// </summary>
        public override void FireEvent(object sender, KeyEventArgs keyEvent, char key)
        {
            if (KeyPressed != null)
            {
                KeyPressed(sender, new KeyDownEventArgs() { KeyEvent = keyEvent, ListenFor = this, Key = key });
            }
        }
    }

    /// <summary>
    /// Shared match data for a registration; Scope is either the owning module or an object whose
    /// focus gates the key.
    /// </summary>
    public abstract class ListenForKeyBase
    {
        public List<char> CharToListenFor { get; set; }
        public bool CtrlPressed { get; set; }
        public object Scope { get; set; }
        public IModule Owner { get; set; }

        /// <summary>
        /// Example: CtrlPressed true with characters S and T gives "CTRL + S,T".
        /// </summary>
        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();

            if (CtrlPressed)
            {
                builder.Append("CTRL + ");
            }

            builder.Append(string.Join(",", CharToListenFor));

            return builder.ToString();
        }

        public abstract void FireEvent(object sender, KeyEventArgs keyEvent, char key);
    }

    public class ListenForKeyCommand : ListenForKeyBase
    {
        public ICommand Command { get; set; }
        public object CommandParameter { get; set; }

        /// <summary>
        /// Sender and key are ignored; a command whose CanExecute is false does nothing, yet it
        /// still ends KeyDown's scan.
        /// </summary>
        public override void FireEvent(object sender, KeyEventArgs keyEvent, char key)
        {
            if (Command != null)
            {
                if (Command.CanExecute(CommandParameter))
                {
                    Command.Execute(CommandParameter);
                }
            }
        }
    }

    /// <summary>
    /// Focus state for one module, holding at most one focused object per runtime type.
    /// </summary>
    internal class OwnerObject
    {
        internal IModule Owner;
        internal Dictionary<Type, object> FocusedObjects = new Dictionary<Type, object>();

        internal OwnerObject(IModule owner)
        {
            this.Owner = owner;
        }

        internal void AddFocus(object focusOn)
        {
            if (!FocusedObjects.ContainsKey(focusOn.GetType()))
            {
                FocusedObjects.Add(focusOn.GetType(), focusOn);
            }
            else
            {
                FocusedObjects[focusOn.GetType()] = focusOn;
            }
        }

        /// <summary>
        /// A registration matches when its owner is this module by reference and either its scope
        /// is the module itself or the object currently focused for the scope's runtime type is
        /// that same scope instance. Example: a grid used as scope matches only while that grid,
        /// not another grid of the same type, was the last one reported focused.
        /// </summary>
        internal bool ListeningForThisKey(ListenForKeyBase key)
        {
            if (key == null)
                return false;
            else if (key.Owner != Owner)
                return false;
            else if (key.Scope == Owner) //  The module is the scope
                return true;
            else if (!FocusedObjects.ContainsKey(key.Scope.GetType()))
                return false;
            else if (FocusedObjects[key.Scope.GetType()] != key.Scope)
                return false;

            return true;
        }
    }
}
