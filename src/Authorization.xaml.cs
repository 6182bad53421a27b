/*
 * Builds a sign-in page in code that switches between three forms: login name with password,
 * numeric ID with password, and registration with a captcha. update() clears pageContent and
 * rebuilds the controls for currentView, and the switch buttons change currentView and call it
 * again. The sign-in forms pass their fields to authorize(), while registration sends its own
 * request. Both paths hand a successful reply to parseResponse(), which stores the credentials,
 * starts Kernel.Instance and goes back. loadCaptcha() fills the shared captchaHash field that the
 * registration request reads later.
 */
using System;
using System.Collections.Generic;
using System.IO.IsolatedStorage;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using Microsoft.Phone.Shell;
using Mafia.Resources;
using System.Xml.Linq;
using System.Windows.Shapes;
using System.Windows.Media;
using System.ComponentModel;

namespace Mafia {
    public partial class Authorization : PhoneApplicationPage {
        /// <summary>
        /// View codes for currentView; the field's default of 0 means the page opens on the login
        /// form.
        /// </summary>
        private const int VIEW_LOGIN = 0;
        private const int VIEW_ID = 1;
        private const int VIEW_REG = 2;
        /// <summary>
        /// Application settings where parseResponse() keeps the uid and password after a successful
        /// sign-in.
        /// </summary>
        private IsolatedStorageSettings settings;
        private int currentView;
        /// <summary>
        /// Hash of the captcha currently shown. loadCaptcha() sets it when its response arrives and
        /// registration sends it; it stays null until the first response comes back, and each
        /// reload replaces it.
        /// </summary>
        private string captchaHash;
        public Authorization() {
            InitializeComponent();
            settings = IsolatedStorageSettings.ApplicationSettings;

            // Draws the first form, since currentView is still VIEW_LOGIN here.
            update();
        }

        private void update() {
            // Rebuilding from scratch discards the previous form's controls, so anything typed
            // there is lost when switching views.
            pageContent.Children.Clear();

            // All switch sections share one scope, so title, password, altSP and the others are
            // declared in the first case and only reassigned in later ones. Only one case runs per
            // call, and each call gets fresh locals, so every click handler below reads the
            // controls made in that same call.
            switch (currentView) {
                case VIEW_LOGIN:
                    var title = new TextBlock();
                    title.Text = "Авторизация";
                    title.FontSize = 36;
                    title.HorizontalAlignment = HorizontalAlignment.Center;
                    title.Margin = new Thickness(0, 30, 0, 0);
                    pageContent.Children.Add(title);

                    var loginText = new TextBlock();
                    loginText.Text = "Логин:";
                    loginText.Margin = new Thickness(15, 30, 0, 0);
                    pageContent.Children.Add(loginText);

                    var login = new TextBox();
                    pageContent.Children.Add(login);

                    var passwordText = new TextBlock();
                    passwordText.Text = "Пароль:";
                    passwordText.Margin = new Thickness(15, 15, 0, 0);
                    pageContent.Children.Add(passwordText);

                    var password = new PasswordBox();
                    pageContent.Children.Add(password);

                    var auth = new Button();
                    auth.Content = "Войти";
                    // The handler reads login and password at click time, so it sends whatever is
                    // typed then.
                    auth.Click += (object sender, RoutedEventArgs e) => {
                        var post = new Dictionary<string, string>();
                        // The 'ps' key is required because authorize() reads post["ps"] back when
                        // the reply arrives; the ID form uses the same key.
                        post.Add("user", login.Text);
                        post.Add("ps", password.Password);

                        authorize(post);
                    };
                    pageContent.Children.Add(auth);

                    var altSP = new StackPanel();
                    altSP.Orientation = System.Windows.Controls.Orientation.Horizontal;
                    altSP.HorizontalAlignment = HorizontalAlignment.Center;
                    altSP.Margin = new Thickness(0, 60, 0, 0);
                    pageContent.Children.Add(altSP);

                    var loginById = new Button();
                    loginById.Content = "Вход по ID";
                    // Switching view re-enters update(), which replaces this whole form.
                    loginById.Click += (object sender, RoutedEventArgs e) => {
                        currentView = VIEW_ID;
                        update();
                    };
                    altSP.Children.Add(loginById);

                    var reg = new Button();
                    reg.Content = "Регистрация";
                    reg.Click += (object sender, RoutedEventArgs e) => {
                        currentView = VIEW_REG;
                        update();
                    };
                    altSP.Children.Add(reg);
                    break;
                case VIEW_ID:
                    title = new TextBlock();
                    title.Text = "Авторизация";
                    title.FontSize = 36;
                    title.HorizontalAlignment = HorizontalAlignment.Center;
                    title.Margin = new Thickness(0, 30, 0, 0);
                    pageContent.Children.Add(title);

                    var idText = new TextBlock();
                    idText.Text = "ID:";
                    idText.Margin = new Thickness(15, 30, 0, 0);
                    pageContent.Children.Add(idText);

                    var id = new TextBox();
                    // The numeric input scope only changes the on-screen keyboard; the text is
                    // sent as typed in the 'id' field.
                    id.InputScope = Utils.getInputScope(InputScopeNameValue.Number);
                    pageContent.Children.Add(id);

                    passwordText = new TextBlock();
                    passwordText.Text = "Пароль:";
                    passwordText.Margin = new Thickness(15, 15, 0, 0);
                    pageContent.Children.Add(passwordText);

                    password = new PasswordBox();
                    pageContent.Children.Add(password);

                    auth = new Button();
                    auth.Content = "Войти";
                    auth.Click += (object sender, RoutedEventArgs e) => {
                        var post = new Dictionary<string, string>();
                        post.Add("id", id.Text);
                        post.Add("ps", password.Password);

                        authorize(post);
                    };
                    pageContent.Children.Add(auth);

                    altSP = new StackPanel();
                    altSP.Orientation = System.Windows.Controls.Orientation.Horizontal;
                    altSP.HorizontalAlignment = HorizontalAlignment.Center;
                    altSP.Margin = new Thickness(0, 60, 0, 0);
                    pageContent.Children.Add(altSP);
                    
                    loginById = new Button();
                    loginById.Content = "Вход по логину";
                    loginById.Click += (object sender, RoutedEventArgs e) => {
                        currentView = VIEW_LOGIN;
                        update();
                    };
                    altSP.Children.Add(loginById);

                    reg = new Button();
                    reg.Content = "Регистрация";
                    reg.Click += (object sender, RoutedEventArgs e) => {
                        currentView = VIEW_REG;
                        update();
                    };
                    altSP.Children.Add(reg);
                    break;
                case VIEW_REG:
                    title = new TextBlock();
                    title.Text = "Регистрация";
                    title.FontSize = 36;
                    title.HorizontalAlignment = HorizontalAlignment.Center;
                    title.Margin = new Thickness(0, 30, 0, 0);
                    pageContent.Children.Add(title);

                    loginText = new TextBlock();
                    loginText.Text = "Логин:";
                    loginText.Margin = new Thickness(15, 30, 0, 0);
                    pageContent.Children.Add(loginText);

                    login = new TextBox();
                    pageContent.Children.Add(login);

                    passwordText = new TextBlock();
                    passwordText.Text = "Пароль:";
                    passwordText.Margin = new Thickness(15, 5, 0, 0);
                    pageContent.Children.Add(passwordText);

                    password = new PasswordBox();
                    pageContent.Children.Add(password);

                    var password2Text = new TextBlock();
                    password2Text.Text = "Пароль, еще раз:";
                    password2Text.Margin = new Thickness(15, 5, 0, 0);
                    pageContent.Children.Add(password2Text);

                    var password2 = new PasswordBox();
                    pageContent.Children.Add(password2);

                    var emailText = new TextBlock();
                    emailText.Text = "E-mail (необязательно):";
                    emailText.Margin = new Thickness(15, 5, 0, 0);
                    pageContent.Children.Add(emailText);

                    var email = new TextBox();
                    email.InputScope = Utils.getInputScope(InputScopeNameValue.EmailNameOrAddress);
                    pageContent.Children.Add(email);

                    var captchaText = new TextBlock();
                    captchaText.Text = "Введите код с картинки:";
                    captchaText.Margin = new Thickness(15, 5, 0, 0);
                    pageContent.Children.Add(captchaText);

                    var captchaSP = new StackPanel();
                    captchaSP.Orientation = System.Windows.Controls.Orientation.Horizontal;
                    captchaSP.HorizontalAlignment = HorizontalAlignment.Center;
                    pageContent.Children.Add(captchaSP);

                    var image = new Image();
                    // Stretch.None shows the captcha at the size the server sends.
                    image.Stretch = Stretch.None;
                    captchaSP.Children.Add(image);
                    // Starts the first captcha request; the picture appears later, when its
                    // response arrives.
                    loadCaptcha(image);

                    var imageBrush = new ImageBrush();
                    // The refresh icon is used only as an opacity mask, so the rectangle shows its
                    // shape in the theme's foreground colour and follows light and dark themes.
                    imageBrush.ImageSource = new BitmapImage(new Uri("Assets/refresh.png", UriKind.Relative));

                    var imageRect = new Rectangle();
                    imageRect.Width = 50;
                    imageRect.Height = 50;
                    imageRect.Fill = (SolidColorBrush)Application.Current.Resources["PhoneForegroundBrush"];
                    imageRect.OpacityMask = imageBrush;

                    var reloadImageButton = new Button();
                    // A 76 by 76 button with no border or padding holds the 50 by 50 icon.
                    reloadImageButton.Width = 76;
                    reloadImageButton.Height = 76;
                    reloadImageButton.BorderThickness = new Thickness(0);
                    reloadImageButton.Padding = new Thickness(0);
                    reloadImageButton.Content = imageRect;
                    reloadImageButton.Click += (object sender, RoutedEventArgs e) => {
                        // Reloading fetches a new hash and picture together and replaces
                        // captchaHash, so the typed code must match the newest picture.
                        loadCaptcha(image);
                    };
                    captchaSP.Children.Add(reloadImageButton);

                    var code = new TextBox();
                    code.InputScope = Utils.getInputScope(InputScopeNameValue.Number);
                    pageContent.Children.Add(code);

                    reg = new Button();
                    reg.Content = "Зарегистрироваться";
                    reg.Click += (object sender, RoutedEventArgs e) => {
                        // Kernel.Instance.sendEmail receives the e-mail text before the request is
                        // built, whatever the server later answers and even when the field is
                        // empty.
                        Kernel.Instance.sendEmail(email.Text);

                        var post = new Dictionary<string, string>();
                        post.Add("user", login.Text);
                        // Registration uses 'pass' and 'confirm' instead of 'ps', so it does not
                        // go through authorize(); the password for parseResponse() is taken
                        // straight from the PasswordBox.
                        post.Add("pass", password.Password);
                        post.Add("confirm", password2.Password);
                        post.Add("number", code.Text);
                        // captchaHash is read at click time, which pairs the typed number with the
                        // most recently loaded picture.
                        post.Add("hash", captchaHash);

                        var regDataLoader = new DataLoader("https://wap.chatsite.example/registration.php", post);
                        regDataLoader.showProgress();
                        regDataLoader.OnFinish += (int result, XDocument xDoc) => {
                            // A result of 0 leads to parsing the reply, where a refusal shows up
                            // as a nonzero error code. Any other value shows a transmission error
                            // and leaves the form as filled.
                            if (result == 0) {
                                parseResponse(xDoc, password.Password);
                            } else {
                                MessageBox.Show("Не удалось передать данные на сервер. Попробуйте еще раз.", "Ошибка!", MessageBoxButton.OK);
                            }
                        };
                        regDataLoader.start();
                    };
                    pageContent.Children.Add(reg);

                    altSP = new StackPanel();
                    altSP.Orientation = System.Windows.Controls.Orientation.Horizontal;
                    altSP.HorizontalAlignment = HorizontalAlignment.Center;
                    altSP.Margin = new Thickness(0, 60, 0, 0);
                    pageContent.Children.Add(altSP);

                    var authById = new Button();
                    authById.Content = "Вход по ID";
                    authById.Click += (object sender, RoutedEventArgs e) => {
                        currentView = VIEW_ID;
                        update();
                    };
                    altSP.Children.Add(authById);

                    var authByLogin = new Button();
                    authByLogin.Content = "Вход по логину";
                    authByLogin.Click += (object sender, RoutedEventArgs e) => {
                        currentView = VIEW_LOGIN;
                        update();
                    };
                    altSP.Children.Add(authByLogin);
                    break;
            }
        }

        /// <summary>
        /// Sends either sign-in form's fields and passes the reply to parseResponse() with the
        /// password read back from post["ps"]. Callers must include that key, or the lookup throws
        /// KeyNotFoundException.
        /// </summary>
        private void authorize(Dictionary<string, string> post) {
            var authDataLoader = new DataLoader("https://wap.chatsite.example/auth.php", post);
            authDataLoader.showProgress();
            authDataLoader.OnFinish += (int result, XDocument xDoc) => {
                if (result == 0) {
                    parseResponse(xDoc, post["ps"]);
                } else {
                    MessageBox.Show("Не удалось передать данные на сервер. Попробуйте еще раз.", "Ошибка!", MessageBoxButton.OK);
                }
            };
            authDataLoader.start();
        }

        /// <summary>
        /// Reads the error code from the reply: 0 means signed in, and anything else shows the text
        /// of the error element. On success the uid and password are written to settings and saved
        /// before Kernel.Instance.start() receives the session id, uid, user name, password and
        /// avatar from the same reply.
        /// </summary>
        private void parseResponse(XDocument xDoc, string password) {
            // Any value other than 0, including the -1 passed as the last argument, leads to the
            // error branch.
            var error = Utils.parseInt(xDoc, "error", "code", -1);

            if (error == 0) {
                var uid = Utils.parseString(xDoc, "user", "id", "");
                settings["uid"] = uid;
                settings["password"] = password;
                settings.Save();

                Kernel.Instance.start( Utils.parseString(xDoc, "SID"),
                                       uid,
                                       Utils.parseString(xDoc, "user"),
                                       password,
                                       Utils.parseString(xDoc, "avatar"));
                
                // Returns to the page that opened this one; if there is no back entry, the page
                // stays open after a successful sign-in.
                if (NavigationService.CanGoBack) {
                    NavigationService.GoBack();
                }
            } else {
                MessageBox.Show(Utils.parseString(xDoc, "error"), "Ошибка!", MessageBoxButton.OK);
            }
        }

        /// <summary>
        /// Fetches a new hash without post data, then points the image at a picture named after
        /// that hash. The hash kept for registration and the picture shown therefore come from the
        /// same response; a hash "abc" gives tmp/secabc.jpg.
        /// </summary>
        private void loadCaptcha(Image image) {
            var captchaDataLoader = new DataLoader("http://wap.chatsite.example/registration.php");
            captchaDataLoader.showProgress();
            captchaDataLoader.OnFinish += (int result, XDocument xDoc) => {
                captchaHash = Utils.parseString(xDoc, "hash");
                image.Source = new BitmapImage(new Uri("http://wap.chatsite.example/tmp/sec" + captchaHash + ".jpg", UriKind.Absolute));
            };
            captchaDataLoader.start();
        }

        /// <summary>
        /// Pressing Back here asks whether to close the app. OK sets MainPage.mustExit and lets
        /// navigation continue, Cancel sets e.Cancel so the page stays, and base.OnBackKeyPress
        /// runs in both cases.
        /// </summary>
        protected override void OnBackKeyPress(CancelEventArgs e) {
            if (MessageBox.Show("Закрыть приложение?", "Мафия", MessageBoxButton.OKCancel) == MessageBoxResult.OK) {
                MainPage.mustExit = true;
            } else {
                e.Cancel = true;
            }

            base.OnBackKeyPress(e);
        }


        /// <summary>
        /// Reports a page view under the class name, here "Authorization".
        /// </summary>
        private void LayoutRoot_Loaded(object sender, RoutedEventArgs e) {
            GoogleAnalytics.EasyTracker.GetTracker().SendView(this.GetType().Name);
        }
    }
}
