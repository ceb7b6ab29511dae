#!/bin/bash
# Lays out the host's site folder stubs/DnnHost/site: builds the parts and the host, copies their assemblies
# (not the tests') into bin/, links each part's src/ folder as DesktopModules/<Name>, makes the portal's folder.
cd "$(dirname "$0")/.."
dotnet build GaldeNoModules.slnx -v q -nologo || exit 1
site=stubs/DnnHost/site
mkdir -p $site/bin $site/DesktopModules $site/Portals/0
for d in build/bin/*/; do
  case "$d" in *[Tt]ests/) continue ;; esac
  cp "$d"*.dll "$d"*.pdb $site/bin/ 2>/dev/null
done
cp build/bin/DnnHost/DnnHost.exe $site/bin/
ln -sfn ../../../../001_GaldeNoModulesContentPro/src $site/DesktopModules/ContentPro
ln -sfn ../../../../002_GaldeNoModules/src/psCookieCompliancy $site/DesktopModules/psCookieCompliancy
ln -sfn ../../../../003_GaldeNoModules/src/psPageCache $site/DesktopModules/psPageCache
ln -sfn ../../../../004_GaldeNoModulespsSiteSearch/src $site/DesktopModules/psSiteSearch
# DNN ships jQuery with the site; the host serves Debian's (a copy: Mono serves a linked file as its link).
mkdir -p $site/Resources/Shared/Scripts/jquery
cp --remove-destination /usr/share/javascript/jquery/jquery.min.js $site/Resources/Shared/Scripts/jquery/jquery.js
# psCookieCompliancy ships the SimpleModal plugin in its js/ folder; the stand-in goes there.
cp stubs/SimpleModal/jquery.simplemodal.1.4.3.min.js 002_GaldeNoModules/src/psCookieCompliancy/js/
