using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

/// <summary>
/// A binding of a control property to a view model property. The view model's PropertyChanged is
/// passed to the control on the thread of the owning control (the page that made the binding),
/// and CleanupBindings removes all bindings a page made, so the view model no longer holds it.
/// </summary>
public class PropertyBinding : Binding
{
    private static readonly Dictionary<Control, List<PropertyBinding>> bindingsByOwner = new Dictionary<Control, List<PropertyBinding>>();

    private readonly Control owner;
    private readonly INotifyPropertyChanged notifyingSource;

    public PropertyBinding(Control owner, string propertyName, object dataSource, string dataMember)
        : this(owner, propertyName, dataSource, dataMember, false, DataSourceUpdateMode.OnValidation)
    {
    }

    public PropertyBinding(Control owner, string propertyName, object dataSource, string dataMember, bool formattingEnabled, DataSourceUpdateMode dataSourceUpdateMode)
        : base(propertyName, dataSource, dataMember, formattingEnabled, dataSourceUpdateMode)
    {
        this.owner = owner ?? throw new ArgumentNullException(nameof(owner));
        notifyingSource = dataSource as INotifyPropertyChanged;
        if (notifyingSource != null)
            notifyingSource.PropertyChanged += Source_PropertyChanged;

        lock (bindingsByOwner)
        {
            if (!bindingsByOwner.TryGetValue(owner, out var list))
                bindingsByOwner[owner] = list = new List<PropertyBinding>();
            list.Add(this);
        }
    }

    private void Source_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
        if (!string.IsNullOrEmpty(e.PropertyName) && e.PropertyName != BindingMemberInfo.BindingField)
            return;
        if (Control == null || Control.IsDisposed)
            return;

        if (owner.IsHandleCreated && owner.InvokeRequired)
            owner.BeginInvoke((Action)ReadValue);
        else
            ReadValue();
    }

    /// <summary>Removes every binding made for this owner from its control and from the view model's event.</summary>
    public static void CleanupBindings(Control owner)
    {
        List<PropertyBinding> list;
        lock (bindingsByOwner)
        {
            if (!bindingsByOwner.TryGetValue(owner, out list))
                return;
            bindingsByOwner.Remove(owner);
        }

        foreach (var binding in list)
        {
            if (binding.notifyingSource != null)
                binding.notifyingSource.PropertyChanged -= binding.Source_PropertyChanged;
            binding.Control?.DataBindings.Remove(binding);
        }
    }
}

public static class PropertyBindingExtensions
{
    /// <summary>Binds a property of this control to a view model property through a PropertyBinding of the owner.</summary>
    public static void Bind(this Control control, Control owner, string propertyName, object dataSource, string dataMember)
    {
        control.DataBindings.Add(new PropertyBinding(owner, propertyName, dataSource, dataMember));
    }
}
