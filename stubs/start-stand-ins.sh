# Starts the stand-ins that the tests and the programs talk to (sourced by test.sh and the
# README's start commands); each is started once and found running the next time.
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
# with the data folder that the installer makes, and the Desktop folder that Windows has
mkdir -p "$root/.run" ~/ADChangeTracker/Settings ~/Desktop
up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
if ! up 14330; then
  [ -f "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" ] || dotnet build "$root/stubs/SqlServer/SqlServer.csproj" -nologo -v q >/dev/null
  mkdir -p "$root/.run/sqldata"
  setsid nohup dotnet "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" 14330 sa 'Security#1' "$root/.run/sqldata" >"$root/.run/sqlserver.log" 2>&1 &
  for i in $(seq 100); do up 14330 && break; sleep 0.2; done
fi
if ! up 2525; then
  [ -f "$root/stubs/Smtp/bin/Debug/net10.0/SmtpStandIn.dll" ] || dotnet build "$root/stubs/Smtp/SmtpStandIn.csproj" -nologo -v q >/dev/null
  setsid nohup dotnet "$root/stubs/Smtp/bin/Debug/net10.0/SmtpStandIn.dll" 2525 "$root/.run/mail" >"$root/.run/smtp.log" 2>&1 &
  for i in $(seq 100); do up 2525 && break; sleep 0.2; done
fi
# the printer: Debian's CUPS with a cups-pdf queue "PDF", the default, that prints into ~/PDF
if [ "$(lpstat -r 2>/dev/null)" != "scheduler is running" ]; then
  cupsd
  for i in $(seq 50); do [ "$(lpstat -r 2>/dev/null)" = "scheduler is running" ] && break; sleep 0.2; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd -E 2>/dev/null && lpadmin -d PDF
fi
bash "$root/stubs/samba/start.sh" || return 1 2>/dev/null || exit 1
# the domain controller's Security log, for the event log stand-in (stubs/EventLog): the DC's JSON audit lines
export SECURITY_AD_AUDIT_LOG="${SECURITY_AD_DIR:-$root/.run/samba}/samba.log"
# the Group Policy Management Console stand-in (stubs/Com): the DC's sysvol folder and the Windows user it runs as
export SECURITY_GPMC_SYSVOL=${SECURITY_GPMC_SYSVOL:-${SECURITY_AD_DIR:-$root/.run/samba}/state/sysvol} SECURITY_GPMC_PASSWORD=${SECURITY_GPMC_PASSWORD:-${SECURITY_AD_PASSWORD:-Security#1}}
export SECURITY_GPMC_USER=${SECURITY_GPMC_USER:-${SECURITY_AD_DOMAIN:-EXAMPLE}\\Administrator}
bash "$root/stubs/netapi32/build.sh" || return 1 2>/dev/null || exit 1
bash "$root/stubs/user32/build.sh" || return 1 2>/dev/null || exit 1
# the listener service, entered as its installer enters it (ProjectInstaller's name, the product code that the
# service remover uninstalls) in the service control manager stand-in's table; msiexec.exe stands in on the PATH
services=${XDG_CONFIG_HOME:-$HOME/.config}/ServiceControl/Services.txt
mkdir -p "$(dirname "$services")"
grep -q "^ADCT Listener Service	" "$services" 2>/dev/null ||
  printf 'ADCT Listener Service\tADCT Listener Service\t%s\t{5F03ABC9-24D9-45DE-A70E-AEA509B3864C}\n' "$root/bin/ADCTListenerService.exe" >> "$services"
export PATH="$root/stubs/ServiceControl:$PATH"
# the help viewer: Debian's xchm for Mono's Help.ShowHelp, and the hh.exe stand-in on the PATH that opens a page in it;
# without wxWidgets' MIME table xchm takes .htm pages as HTML (shared-mime-info's last word on .htm is XHTML, shown as text)
export MONO_HELP_VIEWER=xchm wx_filesys_no_mimetypesmanager=1 PATH="$root/stubs/HtmlHelp:$PATH"
export SECURITY_SMTP_MAIL="$root/.run/mail"
export LD_LIBRARY_PATH="$root/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
