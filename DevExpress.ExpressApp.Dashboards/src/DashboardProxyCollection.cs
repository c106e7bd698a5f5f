/*
 * Wraps a dashboard data collection so that the dashboard sees a filtered set of properties.
 * DashboardProxyCollection drops descriptors whose names end with "!". It builds its descriptors
 * through DashboardPropertyDescriptorCollection, which decides for each member whether it is
 * browsable in dashboards and can hide non-persistent members. Disposing the proxy also disposes
 * the wrapped collection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;

namespace DevExpress.ExpressApp.Dashboards
{
    internal class DashboardProxyCollection : ProxyCollection, ITypedList, IDisposable
    {
        private bool showPersistentMembersOnly;
        public DashboardProxyCollection(IObjectSpace objectSpace, ITypeInfo typeInfo, object collection, bool showPersistentMembersOnly)
            : base(objectSpace, typeInfo, collection)
        {
            this.showPersistentMembersOnly = showPersistentMembersOnly;
            // The result is cast to XafPropertyDescriptorCollection so that descriptors can be
            // removed from it in place.
            var props = (XafPropertyDescriptorCollection)GetItemProperties(null);
            List<PropertyDescriptor> hiddenProps = new List<PropertyDescriptor>();
            foreach (PropertyDescriptor prop in props)
            {
                if (prop.Name.EndsWith("!"))
                {
                    hiddenProps.Add(prop);
                }
            }
            // Matching descriptors are gathered first and removed in a second pass, so the
            // collection is not changed while it is being enumerated.
            foreach (var hidden in hiddenProps)
            {
                props.Remove(hidden);
            }
        }
        protected override XafPropertyDescriptorCollection CreatePropertyDescriptorCollection(ITypeInfo pdcTypeInfo)
        {
            return new DashboardPropertyDescriptorCollection(pdcTypeInfo, showPersistentMembersOnly);
        }
        /// <summary>
        /// This is explicitly implemented, so it runs when the proxy is disposed through
        /// IDisposable, as the fill service does for stored data sources. The wrapped collection is
        /// disposed before the base cleanup runs.
        /// </summary>
        void IDisposable.Dispose()
        {
            IDisposable originalCollection = OriginalCollection as IDisposable;
            if (originalCollection != null)
            {
                originalCollection.Dispose();
            }
            base.Dispose();
        }
    }
    internal class DashboardPropertyDescriptorCollection : XafPropertyDescriptorCollection
    {
        private bool showPersistentMembersOnly;
        public DashboardPropertyDescriptorCollection(ITypeInfo typeInfo, bool showPersistentMembersOnly)
            : base(typeInfo)
        {
            this.showPersistentMembersOnly = showPersistentMembersOnly;
        }
        protected override XafPropertyDescriptor CreatePropertyDescriptorCore(IMemberInfo memberInfo, string name)
        {
            BrowsableXafPropertyDescriptor result;
            MediaDataObjectAttribute mediaDataAttribute = memberInfo.MemberTypeInfo.FindAttribute<MediaDataObjectAttribute>();
            if (mediaDataAttribute != null)
            {
                // Media data members get a dedicated descriptor named after the member itself
                // rather than the requested name.
                result = new MediaDataPropertyDescriptor(memberInfo, memberInfo.Name, mediaDataAttribute);
            }
            else
            {
                result = new BrowsableXafPropertyDescriptor(memberInfo, name);
            }
            bool dashboardVisible = CheckDashboardVisible(memberInfo);
            // Browsability is overridden only when the dashboard rule disagrees with the member's
            // regular visibility.
            if (memberInfo.IsVisible != dashboardVisible)
            {
                result.SetBrowsable(dashboardVisible);
            }
            return result;
        }
        /// <summary>
        /// The rules run in order and later ones win: start from IsVisible; hide non-persistent,
        /// non-aliased members when showPersistentMembersOnly is set; always show the key member;
        /// let VisibleInDashboardsAttribute override; finally hide anything not in
        /// TypeInfo.Members. For example, with the flag set, a visible non-persistent member
        /// becomes false, but VisibleInDashboards(true) makes it true again.
        /// </summary>
        private bool CheckDashboardVisible(IMemberInfo memberInfo)
        {
            bool result = memberInfo.IsVisible;
            if (showPersistentMembersOnly && !memberInfo.IsPersistent && !memberInfo.IsAliased)
            {
                result = false;
            }
            if (TypeInfo.KeyMember == memberInfo)
            {
                result = true;
            }
            VisibleInDashboardsAttribute attr = memberInfo.FindAttribute<VisibleInDashboardsAttribute>();
            if (attr != null)
            {
                result = attr.IsVisible;
            }
            if (!TypeInfo.Members.Contains(memberInfo))
            {
                result = false;
            }
            return result;
        }
    }
}
