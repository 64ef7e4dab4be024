/*
 * Pairs propagation model parameters with an optional template reference, a nullable Guid plus a
 * name, and raises change notifications.
 */
using System;
using System.ComponentModel;
using MitaTia.Tap7.PropagationModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IPropagationModelSettings : INotifyPropertyChanged
    {
        IPropagationModelParameters PropagationModelParameters { get; set; }

        Guid? TemplateId { get; set; }

        string TemplateName { get; set; }
    }
}
