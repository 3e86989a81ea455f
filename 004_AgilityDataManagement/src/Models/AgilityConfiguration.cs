using System;
using AgilityDataManagement.Interfaces;
using AgilityDataManagement.Models.AgilityProject;
using AgilityDataManagement.Models.AgilityStudio;
using AgilityDataManagement.Models.Machine;
using AgilityDataManagement.Models.MenuAgility;
using AgilityDataManagement.Models.User;

namespace AgilityDataManagement.Models
{
    /// <summary>
    /// Entrega la configuración para la gestión con el Servidor Agility.
    /// </summary>
    public class AgilityConfiguration
    {
        private Machine.Machine _machineSettings;
        private User.User _userSettings;
        private MenuSettings _menuSetting;
        private ControlRoomConnection _controlRoomConnection;
        private AgilityProject.AgilityProject _agilityProjectSettings;
        private StudioSettings _studioSettings;

        /// <summary>
        /// Eventos al agregar configuración.
        /// </summary>
        public event EventHandler OnAddConfiguration;

        /// <summary>
        /// Delega la configuración de proyecto para la automatización.
        /// </summary>
        public AgilityProject.AgilityProject AgilityProjectSettings
        {
            get => _agilityProjectSettings ?? (_agilityProjectSettings = new AgilityProject.AgilityProject());
            set
            {
                _agilityProjectSettings = value;
                OnAddConfiguration?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Delega la configuración de maquina para la automatización.
        /// </summary>
        public Machine.Machine MachineSettings
        {
            get => DeterminateDurationValidation(_machineSettings ?? (_machineSettings = new Machine.Machine())) as Machine.Machine;
            set
            {
                _machineSettings = value;
                OnAddConfiguration?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Delega la configuración de usuario para la automatización.
        /// </summary>
        public User.User UserSettings
        {
            get => DeterminateDurationValidation(_userSettings ?? (_userSettings = new User.User())) as User.User;
            set
            {
                _userSettings = value;
                OnAddConfiguration?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Delega la configuración de menú de proceso para la automatización.
        /// </summary>
        public MenuSettings MenuSettings
        {
            get =>
                _menuSetting ?? (_menuSetting = new MenuSettings {AutomaticUpdate = true, UseProxy = true});
            set
            {
                _menuSetting = value;
                OnAddConfiguration?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Delega la configuración para el comunicado al control room.
        /// </summary>
        public ControlRoomConnection ControlRoomConnection
        {
            get => _controlRoomConnection ?? (_controlRoomConnection = new ControlRoomConnection());
            set
            {
                _controlRoomConnection = value;
                OnAddConfiguration?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Delega la configuración para el comunicado con agility studio.
        /// </summary>
        public StudioSettings StudioSettings
        {
            get => _studioSettings ?? (_studioSettings = new StudioSettings());
            set
            {
                _studioSettings = value;
                OnAddConfiguration?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Determina la duración de la sección en el caso de caducar la sección.
        /// </summary>
        private IExpirable DeterminateDurationValidation(IExpirable section)
        {
            if (section == null) return null;

            var duration = section.LastSavedDay - DateTime.Now;

            return duration.TotalDays < 5 ? section : null;
        }
    }
}
