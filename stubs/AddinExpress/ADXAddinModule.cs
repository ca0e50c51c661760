// Stand-in for Add-in Express: the add-in module base classes. There is no COM here, so a host
// program connects a module itself (ConnectToHost) and clicks its controls by name (ClickControl).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;

namespace AddinExpress.MSO
{
    public class ADXAddinModule : Component
    {
        static readonly List<Type> registered = new List<Type>();
        static ADXAddinModule current;
        IContainer container;
        bool controlsInstalled;

        public event EventHandler AddinInitialize;

        public object HostApplication { get; private set; }
        public string AddinName { get; set; }
        public bool RegisterForAllUsers { get; set; }
        public ADXOfficeHostApp SupportedApps { get; set; }

        /// <summary>The COM add-in module last connected to a host.</summary>
        public static ADXAddinModule CurrentInstance => current;

        /// <summary>The module types registered with ADXRegister / ADXExcelAddinRegister.</summary>
        public static IEnumerable<Type> RegisteredModules => registered.AsReadOnly();

        public static void ADXRegister(Type t) { if (!registered.Contains(t)) registered.Add(t); }
        public static void ADXUnregister(Type t) { registered.Remove(t); }

        public virtual IContainer GetContainer() => container ?? (container = new Container());

        /// <summary>Takes the module's controls out of the host: ClickControl finds none after this.</summary>
        public virtual void UninstallControls() { controlsInstalled = false; }

        /// <summary>What the host does on loading the add-in: sets HostApplication and raises AddinInitialize.</summary>
        public void ConnectToHost(object hostApplication)
        {
            HostApplication = hostApplication;
            if (!(this is ADXExcelAddinModule)) current = this;
            controlsInstalled = true;
            AddinInitialize?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Clicks the module's command bar or ribbon button held in the member with this name, as a
        /// user would: only when the module is connected and the button and its parents are enabled
        /// and visible. Returns whether the click was made.
        /// </summary>
        public bool ClickControl(string name)
        {
            if (!controlsInstalled) return false;
            object control = null;
            const BindingFlags flags = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.IgnoreCase | BindingFlags.DeclaredOnly;
            for (Type t = GetType(); t != null && control == null; t = t.BaseType)
            {
                PropertyInfo p = t.GetProperty(name, flags);
                if (p != null && p.GetIndexParameters().Length == 0) control = p.GetValue(this);
                else control = t.GetField(name, flags)?.GetValue(this);
            }
            var c = control as ADXControl;
            if (c == null || !c.CanBeClicked) return false;
            if (c is ADXCommandBarButton b) b.RaiseClick();
            else if (c is ADXRibbonButton r) r.RaiseOnClick();
            else return false;
            return true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                container?.Dispose();
                if (current == this) current = null;
            }
            base.Dispose(disposing);
        }
    }

    /// <summary>An automation add-in module: its public functions are worksheet functions.</summary>
    public class ADXExcelAddinModule : ADXAddinModule
    {
        public static void ADXExcelAddinRegister(Type t) { ADXRegister(t); }
        public static void ADXExcelAddinUnregister(Type t) { ADXUnregister(t); }
    }
}
