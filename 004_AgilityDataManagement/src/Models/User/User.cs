/*
 * Models a signed-in user with identity, token, permission codes, automations and preferences, and
 * implements IExpirable through LastSavedDay. The permission checks split the comma-separated
 * Perms string and look for an exact code. logout clears the identity fields and keeps the token
 * only for auto-login.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AgilityDataManagement.Interfaces;

namespace AgilityDataManagement.Models.User
{
    public class User : IExpirable
    {
        private string _username;

        private Preferences _preferences;

        public User()
        {
        }

        public User(string username, int id, int owner)
        {
            Id = id;
            Owner = owner;
            Username = username;
        }

        public bool success { get; set; }

        public string error { get; set; }

        public int Id { get; set; }

        public int Owner { get; set; }

        public string Token { get; set; }

        /// <summary>
        /// Falls back to Name when no username was set, so after logout clears both, Username reads
        /// null.
        /// </summary>
        public string Username { set => _username = value; get => _username ?? Name; }

        public string Perms { get; set; }

        public List<Auto> Autos { get; set; }

        // User full name
        public string Name { get; set; }

        // App password
        public string Password { get; set; }

        /// <summary>
        /// True only when Perms holds the exact entry "O": "S,O" gives true, but in "S, O" the
        /// entry " O" does not match.
        /// </summary>
        public bool IsFullDeveloper
        {
            get
            {
                if (string.IsNullOrWhiteSpace(Perms))
                {
                    return false;
                }

                return !string.IsNullOrWhiteSpace(Perms.Split(',').FirstOrDefault(p => p == "O"));
            }
        }

        /// <summary>
        /// Same exact-entry check, for "S".
        /// </summary>
        public bool IsLiteDeveloper
        {
            get
            {
                if (string.IsNullOrWhiteSpace(Perms))
                {
                    return false;
                }

                return !string.IsNullOrWhiteSpace(Perms.Split(',').FirstOrDefault(p => p == "S"));
            }
        }

        /// <summary>
        /// Same exact-entry check, for "L".
        /// </summary>
        public bool IsAgilityRunner
        {
            get
            {
                if (string.IsNullOrWhiteSpace(Perms))
                {
                    return false;
                }

                return !string.IsNullOrWhiteSpace(Perms.Split(',').FirstOrDefault(p => p == "L"));
            }
        }

        public string Email { get; set; }

        public DateTime LastSavedDay { get; set; }

        /// <summary>
        /// Created lazily on first read, so the getter never returns null, even after null has been
        /// assigned.
        /// </summary>
        public Preferences Preferences { get => _preferences ?? (_preferences = new Preferences()); set => _preferences = value; }

        /// <summary>
        /// With AutoLogin true the token is kept; Owner, Perms, Password, LastSavedDay and
        /// Preferences stay unchanged in either case.
        /// </summary>
        public void logout( bool AutoLogin )
        {
            if (!AutoLogin)
            {
                Token = string.Empty;
            }

            success = false;
            error = string.Empty;
            _username = null;
            Id = 0;
            Name = null;
            Autos = null;
            Email = null;
        }
    }
}
