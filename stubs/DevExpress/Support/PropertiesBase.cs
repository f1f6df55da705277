// Stand-in for DevExpress.Web PropertiesBase, IPropertiesOwner, CollectionItem, Collection<T> and the options state managers: values kept in StateBags and tracked as view state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;

namespace DevExpress.Web
{
    /// <summary>
    /// Settings values live in StateBags and are saved as nested view-state arrays: a
    /// PropertiesBase saves its own bag followed by the states of the objects
    /// GetStateManagedObjects lists, in that order, and a Collection&lt;T&gt; saves each item's
    /// type name beside its state so LoadViewState can recreate items when the count differs.
    /// Changes reach the owner only through IPropertiesOwner.Changed, held back between BeginUpdate
    /// and EndUpdate and sent once at the end.
    /// </summary>
    public interface IPropertiesOwner
    {
        void Changed(PropertiesBase properties);
    }

    // A group of settings. Values live in a StateBag (so changes made after tracking starts are
    // saved with the owner's view state); nested settings are listed by GetStateManagedObjects.
    public class PropertiesBase : IStateManager
    {
        private readonly StateBag _state = new StateBag();
        private int _updateCount;
        private bool _changedInUpdate;
        private bool _tracking;

        public PropertiesBase() { }
        public PropertiesBase(IPropertiesOwner owner) { Owner = owner; }

        public IPropertiesOwner Owner { get; private set; }

        public virtual void Assign(PropertiesBase source) { }

        public void BeginUpdate() { _updateCount++; }

        public void EndUpdate()
        {
            if (_updateCount > 0 && --_updateCount == 0 && _changedInUpdate)
            {
                _changedInUpdate = false;
                Changed();
            }
        }

        // Tells the owner that a value changed; inside BeginUpdate/EndUpdate only once at the end.
        protected internal void Changed()
        {
            if (_updateCount > 0) { _changedInUpdate = true; return; }
            if (Owner != null) Owner.Changed(this);
        }

        protected T GetValue<T>(string key, T defaultValue)
        {
            object o = _state[key];
            return o == null ? defaultValue : (T)o;
        }

        protected void SetValue<T>(string key, T defaultValue, T value)
        {
            _state[key] = value;
            Changed();
        }

        protected bool GetBoolProperty(string key, bool defaultValue) { return GetValue(key, defaultValue); }
        protected void SetBoolProperty(string key, bool defaultValue, bool value) { SetValue(key, defaultValue, value); }
        protected int GetIntProperty(string key, int defaultValue) { return GetValue(key, defaultValue); }
        protected void SetIntProperty(string key, int defaultValue, int value) { SetValue(key, defaultValue, value); }
        protected string GetStringProperty(string key, string defaultValue) { return GetValue(key, defaultValue); }
        protected void SetStringProperty(string key, string defaultValue, string value) { SetValue(key, defaultValue, value); }
        protected object GetObjectProperty(string key, object defaultValue) { return GetValue(key, defaultValue); }
        protected void SetObjectProperty(string key, object defaultValue, object value) { SetValue(key, defaultValue, value); }
        protected T GetEnumProperty<T>(string key, T defaultValue) { return GetValue(key, defaultValue); }
        protected void SetEnumProperty<T>(string key, T defaultValue, T value) { SetValue(key, defaultValue, value); }

        protected virtual IStateManager[] GetStateManagedObjects() { return new IStateManager[0]; }

        bool IStateManager.IsTrackingViewState { get { return _tracking; } }

        void IStateManager.TrackViewState()
        {
            _tracking = true;
            ((IStateManager)_state).TrackViewState();
            foreach (IStateManager child in GetStateManagedObjects()) child.TrackViewState();
        }

        object IStateManager.SaveViewState()
        {
            object own = ((IStateManager)_state).SaveViewState();
            object[] children = GetStateManagedObjects().Select(c => c.SaveViewState()).ToArray();
            if (own == null && children.All(c => c == null)) return null;
            return new object[] { own, children };
        }

        void IStateManager.LoadViewState(object state)
        {
            object[] pair = state as object[];
            if (pair == null) return;
            if (pair[0] != null) ((IStateManager)_state).LoadViewState(pair[0]);
            object[] children = (object[])pair[1];
            IStateManager[] managed = GetStateManagedObjects();
            for (int i = 0; i < children.Length && i < managed.Length; i++)
                if (children[i] != null) managed[i].LoadViewState(children[i]);
        }
    }

    public interface IAssignableCollection : IEnumerable
    {
        int Count { get; }
    }

    // One element of a Collection<T>; its values are tracked like PropertiesBase values.
    public class CollectionItem : IStateManager
    {
        private readonly StateBag _state = new StateBag();

        public virtual void Assign(CollectionItem source) { }

        protected string GetStringProperty(string key, string defaultValue)
        {
            object o = _state[key];
            return o == null ? defaultValue : (string)o;
        }

        protected void SetStringProperty(string key, string defaultValue, string value) { _state[key] = value; }

        bool IStateManager.IsTrackingViewState { get { return ((IStateManager)_state).IsTrackingViewState; } }
        void IStateManager.TrackViewState() { ((IStateManager)_state).TrackViewState(); }
        object IStateManager.SaveViewState() { return ((IStateManager)_state).SaveViewState(); }
        void IStateManager.LoadViewState(object state) { ((IStateManager)_state).LoadViewState(state); }
    }

    // A list of CollectionItems. Its view state holds every item's type and tracked values, so
    // items added in code come back on the next request.
    public class Collection<T> : IAssignableCollection, IEnumerable<T>, IStateManager where T : CollectionItem
    {
        private readonly List<T> _items = new List<T>();
        private bool _tracking;
        private bool _dirty;

        public int Count { get { return _items.Count; } }
        public T this[int index] { get { return _items[index]; } }

        public void Add(T item)
        {
            _items.Add(item);
            if (_tracking) { ((IStateManager)item).TrackViewState(); _dirty = true; }
        }

        public void Clear() { _items.Clear(); _dirty = true; }

        // Refills this collection with copies of the source's items.
        public virtual void Assign(IAssignableCollection source)
        {
            Clear();
            if (source == null) return;
            foreach (object o in source)
            {
                CollectionItem src = o as CollectionItem;
                if (src == null) continue;
                T copy = (T)Activator.CreateInstance(src.GetType());
                copy.Assign(src);
                Add(copy);
            }
        }

        public IEnumerator<T> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _items.GetEnumerator(); }

        bool IStateManager.IsTrackingViewState { get { return _tracking; } }

        void IStateManager.TrackViewState()
        {
            _tracking = true;
            foreach (T item in _items) ((IStateManager)item).TrackViewState();
        }

        object IStateManager.SaveViewState()
        {
            object[] states = _items.Select(i => ((IStateManager)i).SaveViewState()).ToArray();
            if (!_dirty && states.All(s => s == null)) return null;
            return new object[] { _items.Select(i => i.GetType().AssemblyQualifiedName).ToArray(), states };
        }

        void IStateManager.LoadViewState(object state)
        {
            object[] pair = state as object[];
            if (pair == null) return;
            string[] types = (string[])pair[0];
            object[] states = (object[])pair[1];
            if (types.Length != _items.Count)
            {
                _items.Clear();
                foreach (string t in types) _items.Add((T)Activator.CreateInstance(Type.GetType(t, true)));
                _dirty = true;
            }
            for (int i = 0; i < states.Length; i++)
                if (states[i] != null) ((IStateManager)_items[i]).LoadViewState(states[i]);
        }
    }
}

namespace DevExpress.Web.Internal
{
    // Key/value option storage used by the settings classes that keep their values outside the
    // PropertiesBase bag (the rich-edit and spreadsheet options).
    public class OptionsStateManager : IStateManager
    {
        private readonly StateBag _state = new StateBag();

        public T GetPropertyValue<T>(string key, T defaultValue)
        {
            object o = _state[key];
            return o == null ? defaultValue : (T)o;
        }

        public void SetPropertyValue<T>(string key, T defaultValue, T value) { _state[key] = value; }

        bool IStateManager.IsTrackingViewState { get { return ((IStateManager)_state).IsTrackingViewState; } }
        void IStateManager.TrackViewState() { ((IStateManager)_state).TrackViewState(); }
        object IStateManager.SaveViewState() { return ((IStateManager)_state).SaveViewState(); }
        void IStateManager.LoadViewState(object state) { ((IStateManager)_state).LoadViewState(state); }
    }

    public static class ViewStateUtils
    {
        public static IStateManager[] GetMergedStateManagedObjects(IStateManager[] first, IStateManager[] second)
        {
            return (first ?? new IStateManager[0]).Concat(second ?? new IStateManager[0]).ToArray();
        }
    }

    public static class CommonUtils
    {
        public static void CheckNegativeValue(long value, string name)
        {
            if (value < 0) throw new ArgumentOutOfRangeException(name, value, name + " cannot be negative.");
        }

        public static void CheckNegativeOrZeroValue(long value, string name)
        {
            if (value <= 0) throw new ArgumentOutOfRangeException(name, value, name + " must be greater than zero.");
        }
    }
}

namespace DevExpress.Web.ASPxRichEdit.Internal
{
    public class RichEditOptionsStateManager : DevExpress.Web.Internal.OptionsStateManager { }

    public interface ISettingsWithExternalStateManager
    {
        RichEditOptionsStateManager StateManager { get; }
    }
}

namespace DevExpress.Web.ASPxSpreadsheet.Internal
{
    public class SpreadsheetOptionsStateManager : DevExpress.Web.Internal.OptionsStateManager { }

    public interface ISettingsWithExternalStateManager
    {
        SpreadsheetOptionsStateManager StateManager { get; }
    }
}
