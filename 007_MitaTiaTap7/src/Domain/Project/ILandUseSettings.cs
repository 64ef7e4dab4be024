/*
 * A UseLulc switch plus a catalog and a loss template, each identified by a name and a nullable
 * Guid, with change notification and equality.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface ILandUseSettings : INotifyPropertyChanged, IEquatable<ILandUseSettings>
    {
        bool     UseLulc           { get; set; }
        string   CatalogName       { get; set; }
        Guid?    CatalogId         { get; set; }
        string   LossTemplateName  { get; set; }
        Guid?    LossTemplateId    { get; set; }
    }
}
